/*
 * Translates the text of every slide in the active PowerPoint presentation, and optionally each
 * slide's notes, in two passes. The first pass walks shapes (recursing into groups, tables and
 * SmartArt) and splits their text into paragraphs. Each paragraph is sent as a single GET request
 * to the translation endpoint, and each result is queued in one of three lists together with the
 * COM text frame it came from. The second pass writes the queued translations back into those
 * frames and restores the spacing, boldness, color and hyperlinks that were captured beforehand.
 * Dictionary words are swapped for @n markers before a request and put back afterwards, and each
 * request's character count is posted to the add-in's backend.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Net.Http;
using System.Threading.Tasks;
using System.Runtime.InteropServices;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.PowerPoint;
using System.Net;
using System.Text;
using Translation.Models;
using System.Globalization;

namespace Translation
{
    [Serializable, ClassInterface(ClassInterfaceType.AutoDual), ComVisible(true)]
    public class TranslateService
    {
        /// <summary>
        /// Sent as the auth_key query parameter on every translation request built in
        /// TranslateAndRecordInDB.
        /// </summary>
        private const string TRANSLATE_KEY = "YOUR_DEEPL_AUTH_KEY";

        /// <summary>
        /// Read inside every per-paragraph task: Language is the API code, and LanguageLabel is
        /// matched against dictionary OriginalLanguage values. If it is null when MakeTranslations
        /// runs, the exception is caught inside each task and that paragraph gets no translation.
        /// </summary>
        public TranslateDefinition SelectedTranslateFrom;
        /// <summary>
        /// Supplies the target_lang code, the LanguageLabel used to pick a dictionary translation,
        /// and the PresentationName recorded with each request. Its Language is also compared to
        /// the detected source language so that text already in the target language is skipped.
        /// </summary>
        public TranslateDefinition SelectedTranslateTo;

        /// <summary>
        /// When true, TranslateSlide also queues the body placeholder text of each slide's notes
        /// page.
        /// </summary>
        public bool IncludeNotes;

        /// <summary>
        /// Replaced from TranslateDictService at the start of every MakeTranslations run; while it
        /// is null, ReplaceDictWordBeforeTranslation leaves the content untouched.
        /// </summary>
        public IEnumerable<TranslationDict> CorporateDictionary;

        /// <summary>
        /// Source of the slides that MakeTranslations iterates.
        /// </summary>
        private readonly ActivePresentation _presentation;
        private readonly Microsoft.Office.Interop.PowerPoint.Application _application;

        /// <summary>
        /// Static, so every TranslateService instance serializes its additions to translateItems
        /// and translateNotes on this same object.
        /// </summary>
        private static readonly object thisLock = new object();

        // the translation API gets no bearer token of the add-in's own service
        private static readonly HttpClient translateClient = new HttpClient();

        /// <summary>
        /// Fixed language list: Language holds the uppercase code sent to the API, and
        /// LanguageLabel is the English name compared with dictionary languages.
        /// </summary>
        private static TranslateDefinition[] _translateDefinitions =
        {
            new TranslateDefinition
            {
                Language = "EN",
                LanguageLabel = "English"
            },
            new TranslateDefinition
            {
                Language = "DE",
                LanguageLabel = "German"
            },
            new TranslateDefinition
            {
                Language = "FR",
                LanguageLabel = "French"
            },
            new TranslateDefinition
            {
                Language = "ES",
                LanguageLabel = "Spanish"
            },
            new TranslateDefinition
            {
                Language = "IT",
                LanguageLabel = "Italian"
            },
            new TranslateDefinition
            {
                Language = "NL",
                LanguageLabel = "Dutch"
            },
            new TranslateDefinition
            {
                Language = "PL",
                LanguageLabel = "Polish"
            },
            new TranslateDefinition
            {
                Language = "PT",
                LanguageLabel = "Portuguese"
            },
            new TranslateDefinition
            {
                Language = "RU",
                LanguageLabel = "Russian"
            }
        };

        /// <summary>
        /// Filled by MakeTranslations and consumed by SetTranslations; each entry pairs one source
        /// paragraph with its translation and the frames to write into.
        /// </summary>
        private List<TranslateItem> translateItems = new List<TranslateItem>();
        /// <summary>
        /// Notes-page counterpart of translateItems; entries carry only the text frame and
        /// paragraph, so no formatting is restored for them.
        /// </summary>
        private List<TranslateNote> translateNotes = new List<TranslateNote>();
        /// <summary>
        /// SmartArt node paragraphs, which have only a TextFrame2, so SetTranslations handles them
        /// in a separate loop.
        /// </summary>
        private List<SmartArtTranslateItem> smartArtTranslateItems = new List<SmartArtTranslateItem>();

        /// <summary>
        /// Keeps the application for the dialogs and wraps it for slide access.
        /// </summary>
        public TranslateService(Microsoft.Office.Interop.PowerPoint.Application app)
        {
            _application = app;
            _presentation = new ActivePresentation(app);
            // Sets the protocol for the whole process, not just this instance, so that the HTTPS
            // calls made later negotiate TLS 1.2.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
        }

        /// <summary>
        /// Entry point exposed to COM. It runs the whole dialog flow on a thread-pool task, so the
        /// caller returns immediately and gets no result or error back.
        /// </summary>
        [ComVisible(true)]
        public void Translate()
        {
            Task.Run(() =>
            {
                var accessToken = LoginService.Instance.AccessToken;
                // Without a login there is nothing to show: the method exits silently and no
                // dialog appears.
                if (accessToken == null)
                {
                    return;
                }

                using (var client = new HttpClient())
                {
                    client.SetBearerToken(accessToken);

                    // The character statistics are fetched with the bearer-token client and shown
                    // in the dialog, which also receives this service.
                    var userStats = SolvoliaService.GetRemoteEntity<UserCharStats>(client, "TranslationRequest/userCharsStats");

                    using (var form = new Dialog.TranslateDialog(_translateDefinitions.ToList(), userStats, _application, this))
                    {
                        // The progress dialog is created only if the user confirms; cancelling the
                        // first dialog ends the flow with nothing translated.
                        if (form.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                        {
                            using (var progress = new Dialog.TranslateProgressDialog(_application))
                            {
                                // need both translation action and replacement action
                                progress.LoadActions(new Action<CancellationToken>[] {
                                    MakeTranslations,
                                    SetTranslations
                                });

                                // The settings dialog is hidden rather than closed, because it
                                // stays alive until its using block ends after the progress dialog
                                // returns.
                                form.Hide();
                                progress.ShowDialog();
                            }
                        }
                    }
                }
            });
        }

        /// <summary>
        /// Returns new TranslateDefinition objects with AllSlides set to true, so callers can
        /// change them without touching the static list.
        /// </summary>
        [ComVisible(true)]
        public static TranslateDefinition[] GetAllSupportedLanguages()
        {
            return _translateDefinitions.Select(d => new TranslateDefinition
            {
                AllSlides = true,
                Language = d.Language,
                LanguageLabel = d.LanguageLabel
            }).ToArray();
        }

        /// <summary>
        /// Second pass. Each queued item locates its paragraph again by text and assigns the
        /// translation, then restores the formatting captured from the whole frame. The three lists
        /// are read only, so this pass relies on MakeTranslations having filled them first.
        /// </summary>
        private void SetTranslations(CancellationToken token)
        {
            // Spacing, hyperlink settings, color and bold are captured from the whole frame before
            // any text is assigned, and written back after the assignment.
            foreach (var item in translateItems)
            {
                if (item != null)
                {
                    // remember spacing
                    var spacing = item.TextFrame2.TextRange.Font.Spacing;

                    // remember hyperlink                        
                    var actionSettings = item.TextFrame.TextRange.ActionSettings;

                    //remember color, fix for royal blue
                    var color = item.TextFrame.TextRange.Font.Color;

                    //remember bold style
                    var bold = item.TextFrame2.TextRange.Font.Bold;

                    // Paragraphs(-1, -1) enumerates every paragraph of the frame. The match is
                    // made on current text rather than position, so if several paragraphs share
                    // the same text, each item replaces the first one that still matches.
                    foreach (Microsoft.Office.Interop.PowerPoint.TextRange textRange in item.TextFrame.TextRange.Paragraphs(-1, -1))
                    {
                        // Only the first match is replaced. The loop stops there, so the newly
                        // translated paragraph is not tested against the remaining items in this
                        // frame.
                        if (textRange.Text == item.Paragraph.Text)
                        {
                            textRange.Text = item.Translation;
                            break;
                        }
                    }
                    // textframe2 properties
                    if (item.TextFrame != null
                        && item.TextFrame2.AutoSize !=
                        Microsoft.Office.Core.MsoAutoSize.msoAutoSizeTextToFitShape)
                    {
                        // Shapes that do not support these properties throw here; catching the
                        // exception lets the spacing, color and hyperlink restoration below still
                        // run.
                        try
                        {
                            if (item.TextFrame != null && item.TextFrame.WordWrap != MsoTriState.msoTrue)
                            {
                                item.TextFrame.WordWrap = MsoTriState.msoTrue;
                            }

                            if (item.TextFrame2.WordWrap != MsoTriState.msoTrue)
                            {
                                item.TextFrame2.WordWrap = MsoTriState.msoTrue;
                            }

                            // Only plain text shapes were queued with AutoSize true, so table
                            // cells keep their size while free text boxes shrink their text to
                            // fit.
                            if (item.AutoSize)
                            {
                                item.TextFrame2.AutoSize = Microsoft.Office.Core.MsoAutoSize.msoAutoSizeTextToFitShape;
                            }
                        }
                        catch (Exception)
                        {
                            // already exception on autosize property
                        }
                    }

                    //apply spacing to translated text
                    try
                    {
                        // Everything from here to the hyperlink restore shares a single try, so a
                        // failure at any step skips all the steps after it for this item.
                        item.TextFrame2.TextRange.Font.Spacing = spacing;

                        //apply bold style
                        item.TextFrame2.TextRange.Font.Bold = bold;

                        // warning: color VS tint & shade
                        // check freeform fill color and highlight
                        var bgColor = item.TextFrame2.TextRange.Font.Fill.BackColor;
                        // Text whose color equals the font fill back color, in both RGB and
                        // TintAndShade, is treated as invisible and given a new color. It becomes
                        // WhiteSmoke, or DarkGray if it already was WhiteSmoke, so the result
                        // always differs from the original.
                        if (color.RGB == bgColor.RGB && color.TintAndShade == bgColor.TintAndShade)
                        {
                            // ToOle yields the BGR integer that the Office RGB properties expect.
                            var convertedBackgroundColor = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.WhiteSmoke);
                            if (color.RGB == convertedBackgroundColor)
                            {
                                color.RGB = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.DarkGray);
                            }
                            else
                            {
                                color.RGB = convertedBackgroundColor;
                            }
                        }

                        //apply hyperlink
                        var address = actionSettings[PpMouseActivation.ppMouseClick].Hyperlink.Address;
                        // Address, SubAddress and Action are read from the action settings
                        // captured before the text was replaced, then written back onto the
                        // frame's range below.
                        var subAddress = actionSettings[PpMouseActivation.ppMouseClick].Hyperlink.SubAddress;
                        var hyperlinkAction = actionSettings[PpMouseActivation.ppMouseClick].Action;

                        // The captured color, or its replacement chosen above, is applied to the
                        // entire frame, not only to the translated paragraph.
                        item.TextFrame.TextRange.Font.Color.RGB = color.RGB;
                        item.TextFrame.TextRange.Font.Color.TintAndShade = color.TintAndShade;

                        item.TextFrame.TextRange.ActionSettings[PpMouseActivation.ppMouseClick].Hyperlink.Address = address;
                        item.TextFrame.TextRange.ActionSettings[PpMouseActivation.ppMouseClick].Hyperlink.SubAddress = subAddress;
                        // A non-empty address forces a hyperlink action. Otherwise the earlier
                        // action is restored, except when it is ppActionMixed, which is never
                        // written back.
                        if (!string.IsNullOrEmpty(address))
                        {
                            item.TextFrame.TextRange.ActionSettings[PpMouseActivation.ppMouseClick].Action = PpActionType.ppActionHyperlink;
                        }
                        else
                        {
                            if (hyperlinkAction != PpActionType.ppActionMixed)
                            {
                                item.TextFrame.TextRange.ActionSettings[PpMouseActivation.ppMouseClick].Action = hyperlinkAction;
                            }
                        }
                    }
                    catch (Exception)
                    {

                    }
                }


            }

            // SmartArt items carry only a TextFrame2, so this loop restores spacing alone and
            // always switches autosize to text-to-fit unless it is already set.
            foreach (var item in smartArtTranslateItems)
            {
                if (item != null)
                {
                    //remember spacing
                    var spacing = item.TextFrame2.TextRange.Font.Spacing;
                    // The range returned by the indexer with -1, -1 is iterated piece by piece,
                    // and each piece is compared with the stored paragraph text in the same way as
                    // the first loop.
                    foreach (Microsoft.Office.Core.TextRange2 textRange in item.TextFrame2.TextRange[-1, -1])
                    {
                        if (textRange.Text == item.Paragraph.Text)
                        {
                            textRange.Text = item.Translation;
                            break;
                        }
                    }

                    // textframe2 properties
                    if (item.TextFrame != null
                        && item.TextFrame2.AutoSize !=
                        Microsoft.Office.Core.MsoAutoSize.msoAutoSizeTextToFitShape)
                    {
                        try
                        {
                            if (item.TextFrame2.WordWrap != MsoTriState.msoTrue)
                            {
                                item.TextFrame2.WordWrap = MsoTriState.msoTrue;
                            }

                            // Unlike the first loop, no AutoSize flag is consulted here: every
                            // SmartArt node not already set to fit gets text-to-fit.
                            item.TextFrame2.AutoSize = Microsoft.Office.Core.MsoAutoSize.msoAutoSizeTextToFitShape;

                        }
                        catch (Exception)
                        {
                            // already exception on autosize property
                        }
                    }

                    //apply spacing to translated text
                    item.TextFrame2.TextRange.Font.Spacing = spacing;
                }
            }

            // Notes get only the text swap, with no formatting restoration.
            foreach (var item in translateNotes)
            {
                if (item != null)
                {
                    foreach (Microsoft.Office.Interop.PowerPoint.TextRange textRange in item.TextFrame.TextRange.Paragraphs(-1, -1))
                    {
                        if (textRange.Text == item.Paragraph.Text)
                        {
                            textRange.Text = item.Translation;
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// First pass. It clears the three queues, reloads the dictionary and translates slide by
        /// slide with a client that carries the login bearer token, which is used only to record
        /// usage. The token parameter is checked between slides, so cancelling lets the current
        /// slide finish.
        /// </summary>
        private void MakeTranslations(CancellationToken token)
        {
            // New lists on every run ensure that SetTranslations never reapplies items from an
            // earlier run.
            translateItems = new List<TranslateItem>();
            translateNotes = new List<TranslateNote>();
            smartArtTranslateItems = new List<SmartArtTranslateItem>();
            bool succesfullTranslation = false;

            var service = new TranslateDictService();

            // The enterprise dictionary is loaded once per run and shared by every paragraph
            // request in that run.
            CorporateDictionary = service.EnterpriseDictionary;

            var slides = _presentation.GetAllSlides();

            using (var client = new HttpClient())
            {
                client.SetBearerToken(LoginService.Instance.AccessToken);
                foreach (Microsoft.Office.Interop.PowerPoint.Slide slide in slides)
                {
                    // Once cancelled, the remaining slides are skipped, but the items already
                    // queued stay in the lists for SetTranslations.
                    if (token.IsCancellationRequested)
                    {
                        break;
                    }

                    // The call is placed before || so that every slide is translated even after an
                    // earlier slide has succeeded.
                    succesfullTranslation = TranslateSlide(slide, client) || succesfullTranslation;
                }
            }
        }

        /// <summary>
        /// Translates every shape and then, if IncludeNotes is set, the notes. It returns true if
        /// at least one paragraph was queued.
        /// </summary>
        private bool TranslateSlide(Microsoft.Office.Interop.PowerPoint.Slide slide, HttpClient client)
        {
            bool succesfullTranslation = false;
            foreach (Microsoft.Office.Interop.PowerPoint.Shape shape in slide.Shapes)
            {
                succesfullTranslation = TranslateShape(shape, client) || succesfullTranslation;
            }

            if (IncludeNotes)
            {
                succesfullTranslation = TranslateSlideNotes(slide, client) || succesfullTranslation;
            }

            return succesfullTranslation;
        }

        /// <summary>
        /// Only body placeholders on the notes page are translated, so other notes-page shapes such
        /// as the slide image or header placeholders are ignored.
        /// </summary>
        private bool TranslateSlideNotes(Microsoft.Office.Interop.PowerPoint.Slide slide, HttpClient client)
        {
            bool succesfullTranslation = false;
            foreach (Microsoft.Office.Interop.PowerPoint.Shape shape in slide.NotesPage.Shapes)
            {
                if (shape.Type == MsoShapeType.msoPlaceholder && shape.PlaceholderFormat.Type ==
                    PpPlaceholderType.ppPlaceholderBody)
                {
                    var textFrame = shape.TextFrame;

                    foreach (Microsoft.Office.Interop.PowerPoint.TextRange paragraph in textFrame.TextRange.Paragraphs(-1, -1))
                    {
                        var text = paragraph.Text;
                        // The paragraph separator is stripped before sending. The stored paragraph
                        // keeps its own text, which is what SetTranslations compares against.
                        text = text.Replace("\r", "");

                        try
                        {
                            // Each paragraph is awaited to completion before the next one starts,
                            // so requests are sent one at a time even though they run on the
                            // thread pool.
                            Task.Run(async () =>
                            {
                                try
                                {
                                    // Text with no lowercase characters is lowercased before
                                    // sending and uppercased afterwards. For example, "SALES
                                    // REPORT" is sent as "sales report", and its translation comes
                                    // back in capitals.
                                    bool isUppercase = IsUppercase(text);
                                    if (isUppercase)
                                    {
                                        // translation script cannot handle uppercase characters
                                        text = text.ToLowerInvariant();
                                    }

                                    var translateModel = new TranslateModel
                                    {
                                        SourceLanguage = SelectedTranslateFrom.Language,
                                        TargetLanguage = SelectedTranslateTo.Language,
                                        Content = text,
                                        PresentationName = SelectedTranslateTo.PresentationName
                                    };

                                    // Must run before the request, because it rewrites
                                    // translateModel.Content with @n markers that the request then
                                    // sends.
                                    var dictWords = ReplaceDictWordBeforeTranslation(translateModel);

                                    var response = await TranslateAndRecordInDB(translateModel, client);

                                    // A null response comes from the single-glyph skip or from any
                                    // failed request; the paragraph is then left untranslated.
                                    if (response == null) return;

                                    // Text detected as already in the target language is skipped.
                                    // For example, a German paragraph in a translation into "DE"
                                    // produces no item.
                                    if (response.translations[0].detected_source_language == SelectedTranslateTo.Language) return;

                                    var translation = response.GetTranslations();
                                    // The markers are swapped for the dictionary texts only after
                                    // translation, so the dictionary words pass through the API
                                    // unchanged.
                                    translation = ReplaceDictWordAfterTranslation(translation, dictWords);
                                    if (isUppercase)
                                    {
                                        translation = translation.ToUpperInvariant();
                                    }

                                    // Additions go through the shared static lock, because each
                                    // task runs on a thread-pool thread.
                                    lock (thisLock)
                                    {
                                        translateNotes.Add(new TranslateNote
                                        {
                                            TextFrame = textFrame,
                                            Translation = translation,
                                            Paragraph = paragraph
                                        });
                                    }

                                    // This flag is captured by the lambda and is visible to the
                                    // caller only because GetResult waits for the task to finish.
                                    succesfullTranslation = true;
                                }
                                catch (Exception)
                                {
                                }
                            }).ConfigureAwait(false).GetAwaiter().GetResult();
                        }
                        catch (Exception)
                        {
                            //empty catch in order to appear succeess in UI
                        }
                    }
                }
            }
            return succesfullTranslation;
        }

        private Dictionary<string, string> ReplaceDictWordBeforeTranslation(TranslateModel model)
        {
            var dictTextes = new Dictionary<string, string>();
            // Splitting on single spaces and removing empty entries means a run of spaces
            // collapses to one space when the words are joined again below.
            var words = model.Content.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).ToList();
            if (CorporateDictionary != null)
            {
                var count = 0;
                // Entries are filtered by comparing OriginalLanguage with the source LanguageLabel
                // (for example "German"), not with the language code.
                foreach (var originalText in CorporateDictionary.Where(d => d.OriginalLanguage.Equals(SelectedTranslateFrom.LanguageLabel, StringComparison.InvariantCulture)))
                {
                    // A match needs an exact, case-sensitive word, so "Widget," with a trailing
                    // comma does not match an entry for "Widget".
                    var index = words.IndexOf(originalText.Text);
                    if (index >= 0)
                    {
                        var marker = $"@{count}";
                        // If the entry has no translation in the target label, the original text
                        // is kept, so the word passes through untranslated.
                        var translatedText = originalText.Translations.FirstOrDefault(t => t.Language.Equals(SelectedTranslateTo.LanguageLabel, StringComparison.InvariantCulture))?.Text ?? originalText.Text;
                        // Each remaining occurrence of the word is replaced in turn, and all of
                        // them get the same marker.
                        while (index >= 0)
                        {
                            words[index] = marker;
                            index = words.IndexOf(originalText.Text);
                        }
                        // The counter advances only for entries that matched, so the markers are
                        // numbered @0, @1, and so on with no gaps.
                        dictTextes.Add(marker, translatedText);
                        count++;
                    }
                }
            }
            // Content is rewritten even when nothing matched, which still normalizes the spacing.
            model.Content = string.Join(" ", words);
            return dictTextes;
        }

        /// <summary>
        /// Reverses ReplaceDictWordBeforeTranslation by substituting each marker, in dictionary
        /// enumeration order, with its stored text, wherever the API placed it in the output.
        /// </summary>
        private string ReplaceDictWordAfterTranslation(string translated, Dictionary<string, string> dictTextes)
        {
            StringBuilder text = new StringBuilder(translated);
            foreach (var entry in dictTextes)
            {
                text = text.Replace(entry.Key, entry.Value);
            }

            return text.ToString();
        }

        /// <summary>
        /// Sends a shape to the right handler by type: groups recurse, tables and table-bearing
        /// shapes go cell by cell, text shapes go paragraph by paragraph, and SmartArt goes node by
        /// node. It returns true if at least one paragraph was queued.
        /// </summary>
        private bool TranslateShape(Microsoft.Office.Interop.PowerPoint.Shape shape, HttpClient client)
        {
            Microsoft.Office.Interop.PowerPoint.TextFrame textFrame = null;
            Microsoft.Office.Interop.PowerPoint.TextFrame2 textFrame2 = null;

            bool succesfullTranslation = false;

            // Groups are only recursed into; a group's own text frame is never translated.
            if (shape.Type == Microsoft.Office.Core.MsoShapeType.msoGroup)
            {
                foreach (Microsoft.Office.Interop.PowerPoint.Shape item in shape.GroupItems)
                {
                    succesfullTranslation = TranslateShape(item, client) || succesfullTranslation;
                }
                return succesfullTranslation;
            }

            // table
            if (shape.Type == Microsoft.Office.Core.MsoShapeType.msoTable)
            {
                foreach (Microsoft.Office.Interop.PowerPoint.Row row in shape.Table.Rows)
                {
                    foreach (Microsoft.Office.Interop.PowerPoint.Cell cell in row.Cells)
                    {
                        if (cell.Shape.HasTextFrame == MsoTriState.msoTrue)
                        {
                            succesfullTranslation = TranslateAndUpdateText(cell.Shape.TextFrame.TextRange, cell.Shape.TextFrame, cell.Shape.TextFrame2, false, client) || succesfullTranslation;
                        }
                    }
                }

                return succesfullTranslation;
            }

            // custom layout non group table
            if (shape.HasTable == MsoTriState.msoTrue)
            {
                // This branch catches shapes that report HasTable without being of table type, and
                // handles their cells in the same way as real tables.
                foreach (Microsoft.Office.Interop.PowerPoint.Row row in shape.Table.Rows)
                {
                    foreach (Microsoft.Office.Interop.PowerPoint.Cell cell in row.Cells)
                    {
                        if (cell.Shape.HasTextFrame == MsoTriState.msoTrue)
                        {
                            succesfullTranslation = TranslateAndUpdateText(cell.Shape.TextFrame.TextRange, cell.Shape.TextFrame, cell.Shape.TextFrame2, false, client) || succesfullTranslation;
                        }
                    }
                }

                return succesfullTranslation;
            }

            // A text frame with no text leaves textFrame null, so the final call receives a null
            // range and returns false.
            if (shape.HasTextFrame == MsoTriState.msoTrue)
            {
                // Only frames with text are kept; the text frame check comes before SmartArt, so
                // SmartArt is reached only when the shape has no text frame.
                if (shape.TextFrame.HasText == MsoTriState.msoTrue)
                {
                    textFrame = shape.TextFrame;
                    textFrame2 = shape.TextFrame2;
                }
            }
            else if (shape.HasSmartArt == MsoTriState.msoTrue)
            {
                // The node's TextFrame2 may be null, in which case the handler receives a null
                // range and queues nothing for that node.
                foreach (Microsoft.Office.Core.SmartArtNode node in shape.SmartArt.AllNodes
                    )
                {
                    var nodeTextFrame2 = node.TextFrame2;
                    succesfullTranslation = TranslateAndUpdateSmartArtText(nodeTextFrame2?.TextRange, nodeTextFrame2, client) || succesfullTranslation;
                }

                return succesfullTranslation;
            }

            // Shapes that matched none of the branches also end up here, with a null range, and
            // return false.
            succesfullTranslation = TranslateAndUpdateText(textFrame?.TextRange, textFrame, textFrame2, true, client) || succesfullTranslation;
            return succesfullTranslation;
        }

        /// <summary>
        /// Queues one TranslateItem for each paragraph that translates successfully. autoSize is
        /// true for plain shapes and false for table cells, and SetTranslations uses it to choose
        /// whether to switch on text-to-fit.
        /// </summary>
        private bool TranslateAndUpdateText(Microsoft.Office.Interop.PowerPoint.TextRange textRange,
            Microsoft.Office.Interop.PowerPoint.TextFrame textFrame,
            Microsoft.Office.Interop.PowerPoint.TextFrame2 textFrame2,
            bool autoSize,
            HttpClient client)
        {
            bool succesfullTranslation = false;

            // Empty or null ranges are skipped without making any request.
            if (textRange != null && !string.IsNullOrEmpty(textRange.Text))
            {
                // one line per paragraph
                // dont include line breaks, until some logic is found avoiding cut of sentences

                foreach (Microsoft.Office.Interop.PowerPoint.TextRange paragraph in textRange.Paragraphs(-1, -1))
                {
                    // The separator is removed so that the API receives only the paragraph's own
                    // text.
                    var text = paragraph.Text;
                    text = text.Replace("\r", "");

                    try
                    {
                        // The wait blocks this thread until the request has completed, so the
                        // queue order follows the paragraph order within a frame.
                        Task.Run(async () =>
                        {
                            try
                            {
                                bool isUppercase = IsUppercase(text);
                                if (isUppercase)
                                {
                                    // translation script cannot handle uppercase characters
                                    text = text.ToLowerInvariant();
                                }

                                var translateModel = new TranslateModel
                                {
                                    SourceLanguage = SelectedTranslateFrom.Language,
                                    TargetLanguage = SelectedTranslateTo.Language,
                                    Content = text,
                                    PresentationName = SelectedTranslateTo.PresentationName
                                };

                                var dictWords = ReplaceDictWordBeforeTranslation(translateModel);

                                var response = await TranslateAndRecordInDB(translateModel, client);

                                if (response == null) return;

                                // Only the first translation's detected language is checked.
                                if (response.translations[0].detected_source_language == SelectedTranslateTo.Language) return;

                                var translation = response.GetTranslations();
                                translation = ReplaceDictWordAfterTranslation(translation, dictWords);
                                if (isUppercase)
                                {
                                    translation = translation.ToUpperInvariant();
                                }

                                lock (thisLock)
                                {
                                    // The frames are stored alongside the paragraph so that
                                    // SetTranslations can find the paragraph again and restore
                                    // formatting on the same frames.
                                    translateItems.Add(new TranslateItem
                                    {
                                        TextFrame = textFrame,
                                        TextFrame2 = textFrame2,
                                        Translation = translation,
                                        Paragraph = paragraph,
                                        AutoSize = autoSize
                                    });
                                }

                                succesfullTranslation = true;
                            }
                            catch (Exception)
                            {
                            }
                        }).ConfigureAwait(false).GetAwaiter().GetResult();
                    }
                    catch (Exception)
                    {
                        //empty catch in order to appear succeess in UI
                    }
                }
            }

            return succesfullTranslation;
        }

        /// <summary>
        /// Same flow as TranslateAndUpdateText, but for SmartArt TextFrame2 ranges. No dictionary
        /// markers are applied, so dictionary words are translated like any other text.
        /// </summary>
        private bool TranslateAndUpdateSmartArtText(Microsoft.Office.Core.TextRange2 textRange,
            Microsoft.Office.Core.TextFrame2 textFrame2,
            HttpClient client)
        {
            bool succesfullTranslation = false;
            if (textRange != null && !string.IsNullOrEmpty(textRange.Text))
            {
                // The paragraphs here come from the TextRange2 indexer with -1, -1, rather than
                // the Paragraphs(-1, -1) method used for the classic TextRange.
                var paragraphs = textRange[-1, -1];

                foreach (Microsoft.Office.Core.TextRange2 paragraph in paragraphs)
                {
                    var text = paragraph.Text;
                    text = text.Replace("\r", "");

                    try
                    {
                        Task.Run(async () =>
                        {
                            try
                            {
                                bool isUppercase = IsUppercase(text);
                                if (isUppercase)
                                {
                                    // translation script cannot handle uppercase characters
                                    text = text.ToLowerInvariant();
                                }

                                var translateModel = new TranslateModel
                                {
                                    SourceLanguage = SelectedTranslateFrom.Language,
                                    TargetLanguage = SelectedTranslateTo.Language,
                                    Content = text,
                                    PresentationName = SelectedTranslateTo.PresentationName
                                };

                                // The model goes straight to the request, without dictionary
                                // substitution.
                                var response = await TranslateAndRecordInDB(translateModel, client);

                                if (response == null) return;

                                if (response.translations[0].detected_source_language == SelectedTranslateTo.Language) return;

                                var translation = response.GetTranslations();
                                if (isUppercase)
                                {
                                    translation = translation.ToUpperInvariant();
                                }

                                smartArtTranslateItems.Add(new SmartArtTranslateItem
                                {
                                    TextFrame2 = textFrame2,
                                    Translation = translation,
                                    Paragraph = paragraph
                                });

                                succesfullTranslation = true;
                            }
                            catch (Exception)
                            {
                            }
                        }).ConfigureAwait(false).GetAwaiter().GetResult();
                    }
                    catch (Exception)
                    {
                        //empty catch in order to appear succeess in UI
                    }
                }

            }
            return succesfullTranslation;
        }

        /// <summary>
        /// Calls the translation API for one paragraph and, on success, posts the character count
        /// to the backend. Every failure, including a non-success status, an exception or a failed
        /// deserialization, ends in null, and callers treat null as no translation.
        /// </summary>
        private async Task<TranslateResponse> TranslateAndRecordInDB(TranslateModel translateModel, HttpClient client)
        {
            // dont translate single high pitch characters
            if (translateModel.Content?.Length == 1 &&
                (char.GetUnicodeCategory(translateModel.Content[0]) == UnicodeCategory.PrivateUse ||
                 char.GetUnicodeCategory(translateModel.Content[0]) == UnicodeCategory.OtherNotAssigned))
            {
                return null;
            }

            // The text is escaped because it travels in the query string; the dictionary markers
            // survive the escaping as "%40" and are decoded again by the server.
            var content = Uri.EscapeDataString(translateModel.Content);
            var url =
                $"{SolvoliaService.TRANSLATE_DEEPL_API}?text={content}&target_lang={translateModel.TargetLanguage}&preserve_formatting=1&auth_key={TRANSLATE_KEY}";

            // Without source_lang the API detects the source language itself; the detected
            // language is what callers compare with the target.
            if (translateModel.SourceLanguage != null)
            {
                url += $"&source_lang={translateModel.SourceLanguage}";
            }

            try
            {
                // The static client carries no bearer token; the API is authenticated by the query
                // parameter alone.
                var response = await translateClient.GetAsync(url);
                response.EnsureSuccessStatusCode();
                var resp = await response.Content.ReadAsStringAsync();
                // Deserialization is moved onto a separate task; a malformed body throws and falls
                // through to the catch, giving null.
                var deserializedResponse = await Task.Factory.StartNew(() => Newtonsoft.Json.JsonConvert.DeserializeObject<TranslateResponse>(resp));
                // Usage is recorded only after a successful translation. CharsCount is the length
                // of the content actually sent, after lowercasing and marker substitution, not of
                // the original paragraph.
                SolvoliaService.PostToRemote<TranslateResponse>(client, "TranslationRequest", new TranslateRequestModel
                {
                    PresentationName = translateModel.PresentationName,
                    CharsCount = translateModel.Content.Length
                });

                return deserializedResponse;
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Returns true when no character changes under invariant uppercasing. This makes it true
        /// for an empty string and for text without lowercase letters, such as "123" or "ABC-1".
        /// </summary>
        private bool IsUppercase(string text)
        {
            // It stops at the first character that differs from its uppercase form, so a single
            // lowercase letter is enough to make the result false.
            for (int i = 0; i < text.Length; i++)
            {
                if (text[i] != Char.ToUpper(text[i], CultureInfo.InvariantCulture))
                {
                    return false;
                }
            }

            return true;
        }
    }

    /// <summary>
    /// Dictionary entry matched by ReplaceDictWordBeforeTranslation: OriginalLanguage must equal
    /// the source LanguageLabel (for example "English"), and Text must equal one whole
    /// space-separated word of the paragraph.
    /// </summary>
    public class TranslationDictBase
    {
        /// <summary>
        /// translation id. str(36)
        /// </summary>
        public Guid Id { get; set; }

        /// <summary>
        /// original language. str
        /// </summary>
        public string OriginalLanguage { get; set; }

        /// <summary>
        /// text in original language. str
        /// </summary>
        public string Text { get; set; }

        /// <summary>
        /// user mail or id. str
        /// </summary>
        public string ModifiedBy { get; set; }

        /// <summary>
        /// entrprise id. Guid
        /// </summary>
        public Guid EnterpriseId { get; set; }

        /// <summary>
        /// collection of TranslationDictTranslation. set
        /// </summary>
        public IEnumerable<TranslationDictTranslation> Translations { get; set; } = new HashSet<TranslationDictTranslation>();
    }

    /// <summary>
    /// Dictionary for texts that should not be translated by DeepL
    /// </summary>
    public class TranslationDict : TranslationDictBase
    {
        /// <summary>
        /// datetime created. DateTime
        /// </summary>
        public DateTime Created { get; set; }

        /// <summary>
        /// datetime updated. DateTime
        /// </summary>
        public DateTime Updated { get; set; }
    }

    /// <summary>
    /// translation for dictionary
    /// </summary>
    public class TranslationDictTranslation
    {
        /// <summary>
        /// id of translation. str(36)
        /// </summary>
        public Guid Id { get; set; }

        /// <summary>
        /// translation language. str
        /// </summary>
        public string Language { get; set; }

        /// <summary>
        /// text in language
        /// </summary>
        public string Text { get; set; }

        /// <summary>
        /// Id of TranslationDict. str(36)
        /// </summary>
        public Guid TranslationDictId { get; set; }
    }
}
