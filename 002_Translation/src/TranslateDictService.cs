/*
 * Keeps a cached copy of the enterprise translation dictionary and sends create, edit and delete
 * requests for its entries through the shared HTTP helpers. Each request uses a new HttpClient
 * carrying the login token. The cache loads lazily on the first read of EnterpriseDictionary. If
 * the token is missing or the request fails, the cache stays null and the next read tries again.
 * Delete(Application) reads the selected text on a background task, matches it case-insensitively
 * against the cache, asks for confirmation, and calls the entry-level Delete, removing the entry
 * locally when that succeeds. Save and Edit leave the cache unchanged.
 */
using Microsoft.Office.Interop.PowerPoint;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace Translation
{
    [Serializable]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public class TranslateDictService
    {
        private List<TranslationDict> _enterpriseDict;
        public List<TranslationDict> EnterpriseDictionary
        {
            get
            {
                // A null cache triggers a server load on every access until a load succeeds.
                if (_enterpriseDict == null)
                {
                    GetAndSetDictionary();
                }

                return _enterpriseDict;
            }
            private set
            {
                _enterpriseDict = value;
            }
        }

        [ComVisible(true)]
        internal void GetAndSetDictionary()
        {
            string token = LoginService.Instance.AccessToken;

            // Without a token the load returns early and leaves the cache as it was.
            if (token == null)
            {
                return;
            }

            using (HttpClient client = new HttpClient())
            {
                client.SetBearerToken(token);
                var result = client.GetRemoteEntities<TranslationDict>(SolvoliaService.TRANSLATION_DICTIONARY_API);
                // A failed request yields null, so the cache stays unloaded.
                EnterpriseDictionary = result;
            }
        }

        [ComVisible(true)]
        public bool Save(TranslationDictBase dictInput)
        {
            string token = LoginService.Instance.AccessToken;

            if (token == null)
            {
                return false;
            }

            using (HttpClient client = new HttpClient())
            {
                client.SetBearerToken(token);
                var result = client.PostToRemote<TranslationDict>(SolvoliaService.TRANSLATION_DICTIONARY_API, dictInput);
                // A non-null parsed response counts as success; any failure inside PostToRemote
                // yields null and therefore false.
                return result != null;
            }
        }

        [ComVisible(true)]
        public bool Edit(TranslationDictBase dictInput)
        {
            string token = LoginService.Instance.AccessToken;

            if (token == null)
            {
                return false;
            }

            using (HttpClient client = new HttpClient())
            {
                client.SetBearerToken(token);
                // The entry's Id is appended to the path, giving "TranslationDict/" followed by
                // the Guid.
                var result = client.PutToRemote<TranslationDict>($"{SolvoliaService.TRANSLATION_DICTIONARY_API}/{dictInput.Id.ToString()}", dictInput);
                return result != null;
            }
        }

        [ComVisible(true)]
        public void Delete(Application app)
        {
            Task.Run(() =>
            {
                ActivePresentation activePresentation = new ActivePresentation(app);
                // An empty selection or one without text gives null here through the
                // null-conditional.
                string selected = activePresentation.GetSelectedTextRange()?.Text;

                if (string.IsNullOrWhiteSpace(selected))
                {
                    return;
                }

                // Matching ignores case, and SingleOrDefault throws if two entries differ only by
                // case, such as "API" and "api". A null cache, for example when no user is logged
                // in, leads to the "does not exist" message.
                TranslationDict existingDict = EnterpriseDictionary?.SingleOrDefault(di => selected.Equals(di.Text, StringComparison.InvariantCultureIgnoreCase));
                if (existingDict != null)
                {
                    DialogResult confirmationDialogResult = MessageBox.Show($"Are you sure that you want to delete '{selected}' from dictionary?", "Delete confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question);

                    if (DialogResult.Yes != confirmationDialogResult)
                    {
                        return;
                    }

                    // Calls the entry-level overload, which sends the DELETE request using the
                    // entry's Id.
                    if (Delete(existingDict))
                    {
                        // Removing the entry after the server confirms keeps the cache in step
                        // without a reload.
                        EnterpriseDictionary.Remove(existingDict);
                        System.Windows.Forms.MessageBox.Show("Deleted");
                        return;
                    }
                    else
                    {
                        System.Windows.Forms.MessageBox.Show("Deleting failed!");
                        return;
                    }
                }
                else
                {
                    System.Windows.Forms.MessageBox.Show("Text does not exists in dictionary.");
                    return;
                }
            });
        }

        [ComVisible(true)]
        public bool Delete(TranslationDictBase existingDictEntry)
        {
            string token = LoginService.Instance.AccessToken;

            if (token == null)
            {
                return false;
            }

            using (HttpClient client = new HttpClient())
            {
                client.SetBearerToken(token);
                // DeleteFromRemote returns false on any failure, so false covers both a server
                // refusal and a network error.
                return client.DeleteFromRemote(SolvoliaService.TRANSLATION_DICTIONARY_API, existingDictEntry.Id);
            }
        }
    }
}
