/*
 * A COM-visible entry object that sets the service URLs and creates the service objects and dialog
 * callers use.
 */
using Microsoft.Office.Interop.PowerPoint;
using System;
using System.Runtime.InteropServices;

namespace Translation
{
    [Serializable]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public class Translation
    {
        public bool SetBaseUrl(string apiUrl, string discoveryUrl)
        {
            // Both URLs are required; if either is blank, nothing changes and false is returned.
            if (!string.IsNullOrWhiteSpace(apiUrl) && !string.IsNullOrWhiteSpace(discoveryUrl))
            {
                SolvoliaService.BASE_URL = apiUrl;
                LoginService.Instance.SetBaseUrl(discoveryUrl);
                return true;
            }

            return false;
        }

        public TranslateService GetTranslateService(Application app)
        {
            // Each call builds a new instance, so any state inside it is not shared between calls.
            return new TranslateService(app);
        }

        public TranslateDictService GetTranslateDictService()
        {
            return new TranslateDictService();
        }

        public bool AddToDictionary(Application app)
        {
            // Returns true as soon as the dialog starts in the background, whatever the user then
            // does.
            DictionaryControl.AddToDictionary(app);

            return true;
        }
    }
}
