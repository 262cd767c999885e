// A stand-in for SQL Server, for running and testing the suite here (not part of the product).
// TokenWriter: the TDS 7.2 reply tokens (ENVCHANGE, LOGINACK, COLMETADATA, ROW, ERROR, DONE ...).
using System;
using System.IO;
using System.Text;

namespace SqlServerStandIn
{
    class TokenWriter
    {
        readonly MemoryStream ms = new MemoryStream();
        static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
        static readonly DateTime Base1900 = new DateTime(1900, 1, 1);

        public int Length { get { return (int)ms.Length; } }
        public byte[] ToArray() { return ms.ToArray(); }
        public void Byte(byte b) { ms.WriteByte(b); }
        public void Bytes(byte[] b) { ms.Write(b, 0, b.Length); }
        public void UShort(int v) { Bytes(BitConverter.GetBytes((ushort)v)); }
        public void Int(int v) { Bytes(BitConverter.GetBytes(v)); }
        public void Long(long v) { Bytes(BitConverter.GetBytes(v)); }
        public void BVarChar(string s) { if (s.Length > 255) s = s.Substring(0, 255); Byte((byte)s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
        public void UsVarChar(string s) { if (s.Length > 32000) s = s.Substring(0, 32000); UShort(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

        public void EnvChange(byte type, string now, string before)
        {
            Byte(0xE3); UShort(3 + 2 * (now.Length + before.Length));
            Byte(type); BVarChar(now); BVarChar(before);
        }

        public void EnvCollation(byte[] collation)
        {
            Byte(0xE3); UShort(3 + collation.Length); Byte(7); Byte((byte)collation.Length); Bytes(collation); Byte(0);
        }

        // begin (8): new descriptor; commit (9) / rollback (10): old descriptor
        public void EnvTran(byte type, long id)
        {
            Byte(0xE3); UShort(11); Byte(type);
            if (type == 8) { Byte(8); Long(id); Byte(0); } else { Byte(0); Byte(8); Long(id); }
        }

        public void EnvReset() { Byte(0xE3); UShort(3); Byte(18); Byte(0); Byte(0); }

        public void Done(ushort status, byte curCmd, long count) { Byte(0xFD); DoneBody(status, curCmd, count); }
        public void DoneInProc(ushort status, byte curCmd, long count) { Byte(0xFF); DoneBody(status, curCmd, count); }
        void DoneBody(ushort status, byte curCmd, long count) { UShort(status); UShort(curCmd); Long(count); }

        public void Error(int number, string message)
        {
            var e = new TokenWriter();
            e.Int(number); e.Byte(1); e.Byte(16); e.UsVarChar(message); e.BVarChar("GARVADOR-STANDIN"); e.BVarChar(""); e.Int(1);
            Byte(0xAA); UShort(e.Length); Bytes(e.ToArray());
        }

        public void Results(Result r)
        {
            Byte(0x81); UShort(r.Columns.Length);
            foreach (var c in r.Columns)
            {
                // Every column is declared nullable and updatable whatever its source, and any
                // kind not listed below goes out as nvarchar(max), where SQL Server reports each
                // column's own flags and type.
                Int(0); UShort(0x0009);   // user type; nullable, read/write
                switch (c.Kind)
                {
                    case ColKind.TinyInt: Byte(0x26); Byte(1); break;
                    case ColKind.SmallInt: Byte(0x26); Byte(2); break;
                    case ColKind.Int: Byte(0x26); Byte(4); break;
                    case ColKind.BigInt: Byte(0x26); Byte(8); break;
                    case ColKind.Bit: Byte(0x68); Byte(1); break;
                    case ColKind.Float: Byte(0x6D); Byte(8); break;
                    case ColKind.Money: Byte(0x6E); Byte(8); break;
                    case ColKind.Decimal: Byte(0x6A); Byte(17); Byte(c.Precision); Byte(c.Scale); break;
                    case ColKind.DateTime: Byte(0x6F); Byte(8); break;
                    default: Byte(0xE7); UShort(0xFFFF); Bytes(Collation); break;   // nvarchar(max)
                }
                BVarChar(c.Name ?? "");
            }
            foreach (var row in r.Rows)
            {
                Byte(0xD1);
                for (int i = 0; i < row.Length; i++) Value(r.Columns[i], row[i]);
            }
        }

        void Value(Column c, object v)
        {
            if (c.Kind == ColKind.Text)
            {
                if (v == null) { Long(-1); return; }
                var b = Encoding.Unicode.GetBytes((string)v);
                Long(b.Length);
                if (b.Length > 0) { Int(b.Length); Bytes(b); }
                Int(0);
                return;
            }
            if (v == null) { Byte(0); return; }
            switch (c.Kind)
            {
                case ColKind.TinyInt: Byte(1); Byte(checked((byte)(long)v)); break;
                case ColKind.SmallInt: Byte(2); UShort(checked((short)(long)v)); break;
                case ColKind.Int: Byte(4); Int(checked((int)(long)v)); break;
                case ColKind.BigInt: Byte(8); Long((long)v); break;
                case ColKind.Bit: Byte(1); Byte((bool)v ? (byte)1 : (byte)0); break;
                case ColKind.Float: Byte(8); Bytes(BitConverter.GetBytes((double)v)); break;
                case ColKind.Money:
                    {
                        long m = (long)decimal.Round((decimal)v * 10000m);
                        Byte(8); Int((int)(m >> 32)); Int((int)(uint)m); break;
                    }
                case ColKind.Decimal:
                    {
                        decimal d = decimal.Round((decimal)v, c.Scale);
                        decimal scaled = decimal.Truncate(Math.Abs(d) * (decimal)Math.Pow(10, c.Scale));
                        int[] bits = decimal.GetBits(scaled);
                        Byte(17); Byte(d < 0 ? (byte)0 : (byte)1); Int(bits[0]); Int(bits[1]); Int(bits[2]); Int(0);
                        break;
                    }
                case ColKind.DateTime:
                    {
                        var t = (DateTime)v;
                        int days = (int)(t.Date - Base1900).TotalDays;
                        uint ticks = (uint)Math.Round(t.TimeOfDay.TotalMilliseconds * 3 / 10.0);
                        Byte(8); Int(days); Int((int)ticks); break;
                    }
            }
        }
    }
}
