using System;
using System.Web;

namespace Sys.BusinessLayer.Info
{
    /// <summary>The signed-in user's working values, as the web application keeps them in its session.</summary>
    public static class SysSessions
    {
        /// <summary>The working year (ROC), session key "default_Year".</summary>
        public static int default_Year => Convert.ToInt32(HttpContext.Current.Session["default_Year"]);

        // Read by BL.Emp.BIZ (BLSaly, salyMainData)
        /// <summary>The working month, session key "default_Month".</summary>
        public static int default_Month => Convert.ToInt32(HttpContext.Current.Session["default_Month"]);

        /// <summary>The signed-in user's name, session key "login_UserName".</summary>
        public static string login_UserName => Convert.ToString(HttpContext.Current.Session["login_UserName"]);
    }
}
