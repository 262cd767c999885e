/*
 * Shows EncryptionApp.AutomationSettings.FTPSites in a list and edits the selected site in a
 * property grid. Add and Remove change that collection directly and then rebind through bindSites,
 * which keeps the list selection and the grid on the same site. The grid edits the site objects in
 * place, so changes take effect at once and Close only dismisses the dialog.
 */
using System.Drawing;
using System.Windows.Forms;

namespace fenvibex.DEncrypt.Core.Forms
{
    /// <summary>Edits the FTP sites of the automation settings: add, remove, and each site's fields.</summary>
    public class frmFtpSites : Form
    {
        private readonly ListBox lstSites = new ListBox { Location = new Point(12, 12), Size = new Size(160, 240), DisplayMember = "Server" };
        private readonly PropertyGrid pgSite = new PropertyGrid { Location = new Point(184, 12), Size = new Size(300, 240), ToolbarVisible = false };

        public frmFtpSites()
        {
            Button btnAdd = new Button { Text = "Add", Location = new Point(12, 262) };
            Button btnRemove = new Button { Text = "Remove", Location = new Point(97, 262) };
            Button btnClose = new Button { Text = "Close", DialogResult = DialogResult.OK, Location = new Point(409, 262) };
            Controls.AddRange(new Control[] { lstSites, pgSite, btnAdd, btnRemove, btnClose });
            Text = "FTP Sites";
            ClientSize = new Size(496, 297);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            AcceptButton = btnClose;

            bindSites();
            // Keeps the grid on the list's selection; bindSites sets the grid itself, so it does
            // not depend on this handler.
            lstSites.SelectedIndexChanged += (s, e) => pgSite.SelectedObject = lstSites.SelectedItem;
            // The list shows the server names, so it is refreshed when one is edited.
            pgSite.PropertyValueChanged += (s, e) => bindSites(SelectedSite);
            btnAdd.Click += (s, e) =>
            {
                // A new site starts with an empty Server, so it appears as a blank row until its
                // server is typed.
                FtpSite site = new FtpSite();
                EncryptionApp.AutomationSettings.FTPSites.Add(site);
                bindSites(site);
            };
            btnRemove.Click += (s, e) =>
            {
                // With nothing selected, Remove only rebinds; after a removal nothing is selected
                // and the grid is cleared.
                if (SelectedSite != null)
                    EncryptionApp.AutomationSettings.FTPSites.Remove(SelectedSite);
                bindSites();
            };
        }

        public FtpSite SelectedSite
        {
            get { return (FtpSite)lstSites.SelectedItem; }
            set { lstSites.SelectedItem = value; }
        }

        private void bindSites(FtpSite selected = null)
        {
            // Clearing first makes the list reload even though the same collection is assigned
            // again; DisplayMember is then set again so rows keep showing Server.
            lstSites.DataSource = null;
            lstSites.DataSource = EncryptionApp.AutomationSettings.FTPSites;
            lstSites.DisplayMember = "Server";
            lstSites.SelectedItem = selected;
            pgSite.SelectedObject = selected;
        }
    }
}
