/*
 * Holds the entry point that opens the dictionary dialog, along with plain data classes for
 * translation items, requests, responses and usage statistics. AddToDictionary starts the dialog
 * on a thread-pool task and returns at once. The model classes are property bags; only
 * TranslateResponse and UserCharStats derive values from their data.
 */
using Microsoft.Office.Interop.PowerPoint;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using Translation.Dialog;

namespace Translation
{
    [Serializable]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public static class DictionaryControl
    {
        [ComVisible(true)]
        public static void AddToDictionary(Application app)
        {
            // Task.Run returns immediately, so the caller does not wait for the dialog and does
            // not observe anything thrown inside the task.
            Task.Run(() =>
            {
                // The dialog is shown modally on the pool thread and disposed by the using block
                // once the user closes it.
                using (DictionaryDialog dict = new DictionaryDialog(app))
                {
                    dict.ShowDialog();
                }
            });
        }
    }

    public class TranslateDefinition
    {
        public string Language { get; set; }
        public string LanguageLabel { get; set; }
        public string PresentationName { get; set; }
        /// <summary>
        /// Defaults to true unless a caller sets it to false.
        /// </summary>
        public bool AllSlides { get; set; } = true;
    }

    public class TranslateItem
    {
        public TextFrame TextFrame { get; set; }
        public TextFrame2 TextFrame2 { get; set; }
        public TextRange Paragraph { get; set; }
        public string Translation { get; set; }

        public bool AutoSize { get; set; }
    }

    public class SmartArtTranslateItem
    {
        /// <summary>
        /// Uses the Office Core text types instead of the PowerPoint ones used by TranslateItem.
        /// </summary>
        public Microsoft.Office.Core.TextFrame TextFrame { get; set; }
        public Microsoft.Office.Core.TextFrame2 TextFrame2 { get; set; }
        public Microsoft.Office.Core.TextRange2 Paragraph { get; set; }
        public string Translation { get; set; }
    }

    public class TranslateNote
    {
        public TextFrame TextFrame { get; set; }
        public TextRange Paragraph { get; set; }
        public string Translation { get; set; }
    }

    public class TranslateModel
    {
        public string SourceLanguage { get; set; }
        public string TargetLanguage { get; set; }
        public string Content { get; set; }
        public string PresentationName { get; set; }
    }

    public class TranslateResponse
    {
        /// <summary>
        /// The lower-case property names match the response's JSON keys exactly.
        /// </summary>
        public List<TranslateResponseItem> translations { get; set; }

        public string GetTranslations()
        {
            // Concatenates the text pieces in list order with no separator, so "Hallo" and " Welt"
            // give "Hallo Welt"; a null list yields an empty string.
            return translations != null ? string.Join("", translations.Select(d => d.text).ToList()) : string.Empty;
        }
    }

    public class TranslateResponseItem
    {
        public string detected_source_language { get; set; }
        public string text { get; set; }
    }

    public class TranslateRequestModel
    {
        public string PresentationName { get; set; }
        public long CharsCount { get; set; }
    }

    public class TranslationUserPresentationStat
    {
        public IEnumerable<TranslationStat> Users { get; set; } = new List<TranslationStat>();
        public IEnumerable<TranslationStat> Presentations { get; set; } = new List<TranslationStat>();
    }

    public class TranslationStat
    {
        public string Id { get; set; }
        public string Name { get; set; }
        public long Count { get; set; }
    }

    public class UserCharStats
    {
        public long UsedChars { get; set; }
        /// <summary>
        /// Computed on every read: a total of 500000 and 120000 used give 380000, and the value
        /// goes negative if usage exceeds the total.
        /// </summary>
        public long RemainingChars => TotalAllowedChars - UsedChars;
        public long TotalAllowedChars { get; set; }
    }
}
