using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using PLCSketch.Factory;

namespace PLCSketch.UI
{
    /// <summary>
    /// Factory tools (used by MainForm.m_mnuFactory_Click, behind the PLC's advanced
    /// login, and from the src/Factory model it is the only user of). It keeps the product list
    /// (FactoryConfiguration, Factory.xml) and the production record (FactoryProduction,
    /// Production.xml) in the configuration folder: a product is added and edited in the property
    /// grid, and each unit built from the selected product is registered with the next serial number.
    /// </summary>
    public class UIFactoryTools : Form
    {
        private FactoryConfiguration m_configuration;
        private FactoryProduction m_production;
        private string m_configurationfile;
        private string m_productionfile;

        private ListBox lstProducts;
        private PropertyGrid pgProduct;
        private Button btnAddProduct;
        private Button btnSaveProducts;
        private Label lblCliente;
        private TextBox txtCliente;
        private Label lblCommessa;
        private TextBox txtCommessa;
        private Label lblUniqueID;
        private TextBox txtUniqueID;
        private Label lblNotes;
        private TextBox txtNotes;
        private Button btnRegister;
        private ListView lswProduced;
        private Button btnClose;

        public UIFactoryTools()
        {
            InitializeComponent();
            m_configurationfile = Path.Combine(App.GetDocumentsConfigPath(), "Factory.xml");
            m_productionfile = Path.Combine(App.GetDocumentsConfigPath(), "Production.xml");
            // With no product list yet, the tools start from an empty one that Save writes.
            m_configuration = File.Exists(m_configurationfile) ? FactoryConfiguration.Load(m_configurationfile) : new FactoryConfiguration();
            m_production = FactoryProduction.Load(m_productionfile);
            foreach (Product p in m_configuration.Products)
                lstProducts.Items.Add(p);
            foreach (Fabbricato f in m_production.Fabbricati)
                AddProduced(f);
        }

        private void InitializeComponent()
        {
            this.lstProducts = new ListBox();
            this.pgProduct = new PropertyGrid();
            this.btnAddProduct = new Button();
            this.btnSaveProducts = new Button();
            this.lblCliente = new Label();
            this.txtCliente = new TextBox();
            this.lblCommessa = new Label();
            this.txtCommessa = new TextBox();
            this.lblUniqueID = new Label();
            this.txtUniqueID = new TextBox();
            this.lblNotes = new Label();
            this.txtNotes = new TextBox();
            this.btnRegister = new Button();
            this.lswProduced = new ListView();
            this.btnClose = new Button();
            this.SuspendLayout();
            this.lstProducts.SetBounds(12, 12, 240, 186);
            this.lstProducts.SelectedIndexChanged += new EventHandler(this.lstProducts_SelectedIndexChanged);
            this.pgProduct.SetBounds(260, 12, 360, 220);
            this.pgProduct.ToolbarVisible = false;
            this.pgProduct.PropertyValueChanged += new PropertyValueChangedEventHandler(this.pgProduct_PropertyValueChanged);
            this.btnAddProduct.Text = "Nuovo prodotto";
            this.btnAddProduct.SetBounds(12, 206, 116, 25);
            this.btnAddProduct.Click += new EventHandler(this.btnAddProduct_Click);
            this.btnSaveProducts.Text = "Salva prodotti";
            this.btnSaveProducts.SetBounds(136, 206, 116, 25);
            this.btnSaveProducts.Click += new EventHandler(this.btnSaveProducts_Click);
            this.lblCliente.Text = "Cliente";
            this.lblCliente.SetBounds(12, 244, 80, 16);
            this.txtCliente.SetBounds(96, 241, 156, 20);
            this.lblCommessa.Text = "Commessa";
            this.lblCommessa.SetBounds(260, 244, 80, 16);
            this.txtCommessa.SetBounds(344, 241, 120, 20);
            this.lblUniqueID.Text = "Unique ID";
            this.lblUniqueID.SetBounds(472, 244, 60, 16);
            this.txtUniqueID.SetBounds(536, 241, 84, 20);
            this.lblNotes.Text = "Note";
            this.lblNotes.SetBounds(12, 270, 80, 16);
            this.txtNotes.SetBounds(96, 267, 368, 20);
            this.btnRegister.Text = "Registra";
            this.btnRegister.SetBounds(472, 265, 148, 25);
            this.btnRegister.Click += new EventHandler(this.btnRegister_Click);
            this.lswProduced.SetBounds(12, 298, 608, 180);
            this.lswProduced.View = View.Details;
            this.lswProduced.FullRowSelect = true;
            foreach (string col in new string[] { "SN", "Model", "Rev", "Date", "Cliente", "Commessa" })
                this.lswProduced.Columns.Add(col, 100);
            this.btnClose.Text = "Chiudi";
            this.btnClose.DialogResult = DialogResult.OK;
            this.btnClose.SetBounds(545, 486, 75, 25);
            this.CancelButton = this.btnClose;
            this.ClientSize = new Size(632, 523);
            this.Controls.AddRange(new Control[] { lstProducts, pgProduct, btnAddProduct, btnSaveProducts, lblCliente, txtCliente,
                lblCommessa, txtCommessa, lblUniqueID, txtUniqueID, lblNotes, txtNotes, btnRegister, lswProduced, btnClose });
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Factory tools";
            this.ResumeLayout(false);
        }

        private void AddProduced(Fabbricato f)
        {
            lswProduced.Items.Add(new ListViewItem(new string[] { f.SN.ToString(), f.Model, f.Rev, f.Date, f.Cliente, f.Commessa }));
        }

        private void lstProducts_SelectedIndexChanged(object sender, EventArgs e)
        {
            pgProduct.SelectedObject = lstProducts.SelectedItem;
        }

        private void pgProduct_PropertyValueChanged(object s, PropertyValueChangedEventArgs e)
        {
            // The list shows Product.ToString(), so the row is set again to show the new model/rev.
            if (lstProducts.SelectedIndex >= 0)
                lstProducts.Items[lstProducts.SelectedIndex] = lstProducts.SelectedItem;
        }

        private void btnAddProduct_Click(object sender, EventArgs e)
        {
            Product p = new Product();
            m_configuration.Products.Add(p);
            lstProducts.SelectedIndex = lstProducts.Items.Add(p);
        }

        private void btnSaveProducts_Click(object sender, EventArgs e)
        {
            FactoryConfiguration.Save(m_configurationfile, m_configuration);
        }

        private void btnRegister_Click(object sender, EventArgs e)
        {
            Product p = lstProducts.SelectedItem as Product;
            if (p == null)
                return;
            Fabbricato f = new Fabbricato();
            f.Model = p.Model;
            f.Rev = p.Rev;
            f.PCB = p.PCB;
            f.Description = p.Description;
            f.FirmwareFile = p.FirmwareFile;
            f.Date = DateTime.Now.ToString("yyyy-MM-dd HH:mm");
            f.SN = ++m_production.LastSN;
            f.Cliente = txtCliente.Text;
            f.Commessa = txtCommessa.Text;
            f.UniqueID = txtUniqueID.Text;
            f.Notes = txtNotes.Text;
            m_production.Fabbricati.Add(f);
            FactoryProduction.Save(m_productionfile, m_production);
            AddProduced(f);
        }
    }
}
