"""Test helper: Debian's pyftpdlib FTP server on 127.0.0.1, serving one folder with write access.
Mono's FtpWebRequest asks SIZE before it switches to binary; the handler answers SIZE in either mode,
as most servers do.  Usage: python3 ftpserver.py PORT FOLDER"""
import logging
import sys
from pyftpdlib.authorizers import DummyAuthorizer
from pyftpdlib.handlers import FTPHandler
from pyftpdlib.log import config_logging
from pyftpdlib.servers import FTPServer


class Handler(FTPHandler):
    def ftp_SIZE(self, path):
        kept, self._current_type = self._current_type, 'i'
        try:
            return FTPHandler.ftp_SIZE(self, path)
        finally:
            self._current_type = kept


config_logging(level=logging.WARNING)
auth = DummyAuthorizer()
auth.add_user('tester', 'secret', sys.argv[2], perm='elradfmwMT')
Handler.authorizer = auth
Handler.passive_ports = range(30000, 30100)
FTPServer(('127.0.0.1', int(sys.argv[1])), Handler).serve_forever()
