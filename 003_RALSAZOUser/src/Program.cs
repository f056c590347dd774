/*
 * Starts logging and reads settings from the config file. Command-line switches can then turn on
 * Verbose and Auto. The license key, company name and per-module switches are passed to
 * EWR_Plus.Run. Unless Auto is set, a loading window runs on a second thread during that work and
 * is closed before the main window Form1 runs on this thread; with Auto, neither form is shown.
 * The exit code is whatever Environment.ExitCode holds after EWR_Plus.SetMainError.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Windows.Forms;

namespace RALSAZO_User
{
    static class Program
    {
        /// <summary>
        /// Assigned by the loading thread and polled by Main until the form's handle exists.
        /// </summary>
        private static LoadingForm loadingForm;
        private static Thread loadingThread;

        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static int Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            // Verbose starts off here. The real setting is applied later, once the config and the
            // arguments are read.
            Logger.Initialize(false);
            Logger.AddLine("================", 1);
            Logger.AddLine("Opening config file.", 1);
            ConfigIO configIO = new ConfigIO();
            Logger.AddLine("================", 1);
            Logger.AddLine("Reading config file.", 1);

            bool verboseValue = false;
            configIO.ReadBoolFromConfig("Verbose", ref verboseValue);

            //Check commandline for verbose setting
            string[] args = Environment.GetCommandLineArgs();
            foreach (string arg in args)
            {
                if (arg.ToLower() == "-v" || arg.ToLower() == "/v" || arg.ToLower() == "-verbose" || arg.ToLower() == "/verbose")
                {
                    verboseValue = true;
                    Logger.AddLine("Command-line override: Verbose", 1);
                }
                else if (arg.ToLower() == "whereismylog")
                {
                    // Shows the path Logger.Initialize chose, which may be the temp fallback.
                    MessageBox.Show("My log file is located: " + Logger.LogFile);
                }
            }

            Logger.Verbose = verboseValue;

            bool autoValue = false;
            configIO.ReadBoolFromConfig("Auto", ref autoValue);

            foreach (string arg in args)
            {
                if (arg.ToLower() == "-a" || arg.ToLower() == "/a" || arg.ToLower() == "-auto" || arg.ToLower() == "/auto")
                {
                    autoValue = true;
                    Logger.AddLine("Command-line override: Auto", 1);
                }
            }
            // Auto skips both the loading window and Form1.
            if (!autoValue)
            {
                loadingThread = new Thread(ShowLoadingForm);
                loadingThread.Start();
            }

            string licenseKeyValue = string.Empty;
            configIO.ReadStringFromConfig("LicenseKey", ref licenseKeyValue);

            string companyNameValue = string.Empty;
            configIO.ReadStringFromConfig("CompanyName", ref companyNameValue);

            Dictionary<RalratoModuleType, bool> modulesConfigCheck = new Dictionary<RalratoModuleType, bool>();

            // Every module starts as false, so each enum member is a key before the config is
            // read. The config key is the member's name, for example ESP_Proxy.
            foreach (RalratoModuleType moduleType in Enum.GetValues(typeof(RalratoModuleType)))
            {
                modulesConfigCheck[moduleType] = false;
            }

            foreach (RalratoModuleType moduleType in Enum.GetValues(typeof(RalratoModuleType)))
            {
                // The value goes through a local because a dictionary entry cannot be passed by
                // ref.
                var enabled = modulesConfigCheck[moduleType];
                configIO.ReadBoolFromConfig(moduleType.ToString(), ref enabled);
                modulesConfigCheck[moduleType] = enabled;
            }

            // All three values are passed by ref, so Run may change them.
            EWR_Plus.Run(ref licenseKeyValue, ref companyNameValue, ref modulesConfigCheck);

            if (!autoValue)
            {
                // The loading thread may not have created its window yet.
                while (loadingForm == null || !loadingForm.IsHandleCreated) Thread.Sleep(50);
                //Close loading form
                loadingForm.DoneLoading();
                //wait for it to return
                loadingThread.Join();
                //Run forms
                Application.Run(new Form1());
            }

            EWR_Plus.SetMainError();

            return Environment.ExitCode;
        }

        /// <summary>
        /// Body of the loading thread. It owns the form and its message loop, which ends when
        /// DoneLoading closes the form.
        /// </summary>
        private static void ShowLoadingForm()
        {
            loadingForm = new LoadingForm();
            Application.Run(loadingForm);
        }
    }
}
