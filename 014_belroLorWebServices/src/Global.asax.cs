using System;
using System.Configuration;
using System.Web;
using System.Web.SessionState;
using AlreRen.belroLor.Library;

namespace belroLorWebServices
{
    public class Global : System.Web.HttpApplication
    {
        #region Components Designer generated code

        public Global() : base()
        {
            //This call is required by the Component Designer.
            InitializeComponent();
        }

        //Required by the Component Designer
        private System.ComponentModel.IContainer components;

        //NOTE: The following procedure is required by the Component Designer
        //It can be modified using the Component Designer.
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
        }

        #endregion

        public void Application_Start(object sender, EventArgs e)
        {
            // Fires when the application is started

#if !DEBUG
            global::AlreRen.belroLor.Library.GlobalSettings objGlobalSettings = new global::AlreRen.belroLor.Library.GlobalSettings();
            try
            {
                objGlobalSettings.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString;
                objGlobalSettings.LoadGlobalSettings();
                string strLogFile = ConfigurationManager.AppSettings["LogFile"];
                if (!string.IsNullOrEmpty(strLogFile))
                {
                    AlreRen.Logging.CreateLogFile(strLogFile);
                }
            }
            catch (Exception)
            {
                throw;
            }
            objGlobalSettings = null;
#endif
        }

        public void Session_Start(object sender, EventArgs e)
        {
            // Fires when the session is started

        }

        public void Application_BeginRequest(object sender, EventArgs e)
        {
            // Fires at the beginning of each request

        }

        public void Application_AuthenticateRequest(object sender, EventArgs e)
        {
            // Fires upon attempting to authenticate the user

        }

        public void Application_Error(object sender, EventArgs e)
        {
            // Fires when an error occurs

        }

        public void Session_End(object sender, EventArgs e)
        {
            // Fires when the session ends

        }

        public void Application_End(object sender, EventArgs e)
        {
            // Fires when the application ends

        }
    }
}
