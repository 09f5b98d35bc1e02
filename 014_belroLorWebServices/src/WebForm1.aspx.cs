using System;
using System.Reflection;
using AlreRen.belroLor.Library;

namespace belroLorWebServices
{
    /// <summary>
    /// Version-info page. Its values come from the assembly that contains this class.
    /// </summary>
    public class WebForm1 : System.Web.UI.Page
    {
        protected System.Web.UI.HtmlControls.HtmlForm Form1;
        protected System.Web.UI.WebControls.Label lblVersion;

        public WebForm1()
        {
            // Page_Init and Page_Load are private and are attached to the page events here.
            this.Init += new EventHandler(Page_Init);
            this.Load += new EventHandler(Page_Load);
        }

        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
        }

        #region Automatic Assembly Attributes Retrieval

        public string AsmName
        {
            get
            {
                return Assembly.GetExecutingAssembly().GetName().Name;
            }
        }

        public string AsmFQName
        {
            get
            {
                return Assembly.GetExecutingAssembly().GetName().FullName;
            }
        }

        public string CodeBase
        {
            get
            {
                return Assembly.GetExecutingAssembly().CodeBase;
            }
        }

        /// <summary>
        /// Each attribute property here reads element 0 and throws IndexOutOfRangeException when
        /// the assembly lacks that attribute.
        /// </summary>
        public string Copyright
        {
            get
            {
                Type T = typeof(System.Reflection.AssemblyCopyrightAttribute);
                object[] Attributes =
                        Assembly.GetExecutingAssembly().GetCustomAttributes(T, false);
                return ((System.Reflection.AssemblyCopyrightAttribute)Attributes[0]).Copyright;
            }
        }

        public string Company
        {
            get
            {
                Type T = typeof(System.Reflection.AssemblyCompanyAttribute);
                object[] Attributes =
                        Assembly.GetExecutingAssembly().GetCustomAttributes(T, false);
                return ((System.Reflection.AssemblyCompanyAttribute)Attributes[0]).Company;
            }
        }

        public string Description
        {
            get
            {
                Type T = typeof(System.Reflection.AssemblyDescriptionAttribute);
                object[] Attributes =
                        Assembly.GetExecutingAssembly().GetCustomAttributes(T, false);
                return ((System.Reflection.AssemblyDescriptionAttribute)Attributes[0]).Description;
            }
        }

        public string Product
        {
            get
            {
                Type T = typeof(System.Reflection.AssemblyProductAttribute);
                object[] Attributes =
                        Assembly.GetExecutingAssembly().GetCustomAttributes(T, false);
                return ((System.Reflection.AssemblyProductAttribute)Attributes[0]).Product;
            }
        }

        public string AppTitle
        {
            get
            {
                AssemblyTitleAttribute AssemblyTitleAttr;
                object[] objAttrs;
                objAttrs = System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(AssemblyTitleAttribute), false);
                AssemblyTitleAttr = (AssemblyTitleAttribute)objAttrs[0];
                return AssemblyTitleAttr.Title;
            }
        }

        public string Version
        {
            get
            {
                return Assembly.GetExecutingAssembly().GetName().Version.ToString();
            }
        }

        #endregion

        private void Page_Init(object sender, EventArgs e)
        {
            //CODEGEN: This method call is required by the Web Form Designer
            //Do not modify it using the code editor.
            InitializeComponent();
        }

        private void Page_Load(object sender, EventArgs e)
        {
            // Evaluates the data-binding expressions of the page and all its controls. No other
            // code here fills lblVersion.
            this.Page.DataBind();
        }
    }
}
