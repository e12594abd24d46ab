/*
 * Application class for the site. The constructor builds an empty component container, and every
 * application, session and request event handler here has an empty body, so none of these events
 * changes any state.
 */
namespace ProductWebApp {
    using System;
    using System.ComponentModel;
    using System.Web;
    using System.Web.SessionState;
    
    public class Global : System.Web.HttpApplication {
        /// <summary>
        /// InitializeComponent creates this container in the constructor, and nothing in this class
        /// adds components to it.
        /// </summary>
        private System.ComponentModel.IContainer components;
        
        public Global() {
            InitializeComponent();
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
        }
        
        public void Application_Start(object sender, System.EventArgs e) {
        }
        
        public void Session_Start(object sender, System.EventArgs e) {
        }
        
        public void Application_BeginRequest(object sender, System.EventArgs e) {
        }
        
        public void Application_AuthenticateRequest(object sender, System.EventArgs e) {
        }
        
        public void Application_Error(object sender, System.EventArgs e) {
        }
        
        public void Session_End(object sender, System.EventArgs e) {
        }
        
        public void Application_End(object sender, System.EventArgs e) {
        }
    }
}
