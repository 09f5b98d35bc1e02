namespace belroLorWebServices
{
    using System.Configuration;

    /// <summary>
    /// Represents configuration information (in the Web.Config or App.Config) specifically for the application.
    /// </summary>
    public class AppConfiguration
    {
        /// <summary>
        /// Prevents a default instance of the <see cref="AppConfiguration"/> class from being created.
        /// </summary>
        private AppConfiguration()
        {
            // hide the public, default constructor for this static class.
        }

        /// <summary>
        /// Gets the connection string from the Web.Config or App.Config.
        /// This references the ConnectionStrings>SqlServerConnectionString entry in the configuration file.
        /// </summary>
        /// <value>The connection string settings from the configuration file.</value>
        public static ConnectionStringSettings ConnectionStringSettings
        {
            // Read from configuration on every get. Returns null when there is no
            // SqlServerConnectionString entry, so reading ConnectionString off the result would
            // then throw.
            get
            {
                return ConfigurationManager.ConnectionStrings["SqlServerConnectionString"];
            }
        }
    }
}
