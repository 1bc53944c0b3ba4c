/*
 * Keeps the tool's per-user settings as two option objects, one for the form and one for the
 * model. Both are registered as private options with a ProgramOptions instance created under
 * MY_NAME. The constructor first picks the global option type and the user-name-based private
 * option type. It then creates both option objects through their property setters, so they are
 * registered before the private path is set and the private store is initialized. Callers then use
 * ReadMyUserChanges to load saved values and SaveMyUserChanges to write them back.
 */
using System;
// =====================================================================
using InteropSolidEdgeFramework = SolidEdgeFramework_VALRETIA;
using InteropSolidEdgeFrameworkSupport = SolidEdgeFrameworkSupport_VALRETIA;
using InteropSolidEdgePart = SolidEdgePart_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using System.IO;
using VALRETIA.Framework.Config;
// =====================================================================

namespace GarteRel
{
    class CustomOptions
    {
        private const string MY_NAME = "CamMod";
        private ProgramOptions progOptions = new ProgramOptions(MY_NAME);

        private const string CONFVAL_GLOBAL_CONFIG_FILE = "GlobalOptionsFile";
        private const string GLOBAL_CONFIG_FILE_Name = "CamMod_global.xml";

        private const string PRIVATE_CONFIG_FILE_SUB_PATH = @"VALRETIA\VALRETIA_Tools";
        private const string PRIVATE_CONFIG_FILE_NAME = "CamMod.xml";


        private UserFormOptions FormConfig;
        private UserModelOptions ModelConfig;


        internal UserFormOptions FormOptions
        {
            get
            {
                return FormConfig;
            }
            // Swaps the registration: the previous object is removed from progOptions and the new
            // one is added, so progOptions holds the current instance; assigning null stores null
            // in the field but leaves the old registration in place.
            set
            {
                UserFormOptions Save = FormConfig;
                FormConfig = value;
                
                if ((!(progOptions == null)) & (!(FormConfig == null)))
                {
                    progOptions.RemovePrivateOption(Save);
                    progOptions.AddPrivateOption(FormConfig);
                }
            }
        }

        internal UserModelOptions ModelOptions
        {
            get
            {
                return ModelConfig;
            }
            // Same registration swap as FormOptions, applied to the model settings.
            set
            {
                UserModelOptions Save = ModelConfig;
                ModelConfig = value;
                
                if ((!(progOptions == null)) & (!(ModelConfig == null)))
                {
                    progOptions.RemovePrivateOption(Save);
                    progOptions.AddPrivateOption(ModelConfig);
                }
            }
        }

        public CustomOptions()
        {
            progOptions.GlobalOptType = ProgramOptions.OptTypeGlobal.Default;
            progOptions.PrivateOptType = ProgramOptions.OptTypePrivate.WithUserName;

            InitProfiles();
        }

        private void InitProfiles()
        {
            FormOptions = new UserFormOptions();
            ModelOptions = new UserModelOptions();
            // The private file sits under the user's roaming application data folder plus
            // PRIVATE_CONFIG_FILE_SUB_PATH, and the path is set before InitializePrivate runs.
            progOptions.PrivatePath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + @"\" + PRIVATE_CONFIG_FILE_SUB_PATH;       // "VALRETIA\\VALRETIA_Tools";
             progOptions.InitializePrivate();

        }

        public void ReadMyUserChanges()
        {
            progOptions.ReadUserChanges();
            // If reading left the private options uninitialized, the private file is deleted,
            // recreated by InitializePrivate and read once more; the second read is not checked
            // again.
            if (!progOptions.PrivateInitialized)
            {
                File.Delete(progOptions.PrivateFileName);
                progOptions.InitializePrivate();
                progOptions.ReadUserChanges();
            }
        }

        public void SaveMyUserChanges()
        {
            progOptions.SaveUserChanges();
        }
    }
}
