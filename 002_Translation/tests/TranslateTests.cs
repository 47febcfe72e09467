/*
 * Exercises translation end to end through the add-in, its dialogs and the server. Each test
 * builds slides and runs Translate, then signs in as a fresh user and answers the translate
 * dialog. It waits for the progress form to close before checking the shape texts. UsedChars reads
 * the signed-in user's character count back from the server with the current token, so the counts
 * belong to that user alone.
 */
using Microsoft.Office.Core;
using Microsoft.Office.Interop.PowerPoint;
using System.Linq;
using IdentityModel.Client;
using System.Net.Http;
using System.Windows.Forms;
using Translation.Dialog;
using Xunit;
using static Translation.Tests.Host;

namespace Translation.Tests;

public class TranslateTests
{
    /// <summary>Runs Translate as the host calls it, signing in as user, and answers its dialog.</summary>
    private static string Translate(Application app, string user, bool notes)
    {
        // The dialogs are answered after this call returns, from this thread.
        Addin().GetTranslateService(app).Translate();
        SignIn(user);
        TranslateDialog dialog = Dialog<TranslateDialog>();
        string stats = null;
        On(dialog, () =>
        {
            // The stats label is read before OK, so it shows the usage from before this
            // translation.
            stats = dialog.Controls["stats"].Text;
            ((CheckBox)dialog.Controls["notes"]).Checked = notes;
        });
        Accept(dialog);
        WaitGone<TranslateProgressDialog>();
        return stats;
    }

    private static long UsedChars()
    {
        using HttpClient client = new HttpClient();
        // This relies on the token from the preceding sign-in still being held by LoginService.
        client.SetBearerToken(LoginService.Instance.AccessToken);
        return client.GetRemoteEntity<UserCharStats>("TranslationRequest/userCharsStats").UsedChars;
    }

    [Fact]
    public void SetBaseUrlNeedsBothAddresses()
    {
        Translation addin = Addin();
        // An empty API address or a blank sign-in address is refused, and BASE_URL keeps the value
        // set by Addin.
        Assert.False(addin.SetBaseUrl("", Address));
        Assert.False(addin.SetBaseUrl("http://localhost:1/api/", " "));
        Assert.Equal(Address + "/api/", SolvoliaService.BASE_URL);
        Assert.True(addin.SetBaseUrl(Address + "/api/", Address));
        // Signing in after the accepted call still gives a token from the same server.
        Assert.NotNull(Token(NewUser()));
    }

    [Fact]
    public void SupportedLanguagesAreTheNine()
    {
        Assert.Equal(["English", "German", "French", "Spanish", "Italian", "Dutch", "Polish", "Portuguese", "Russian"],
            TranslateService.GetAllSupportedLanguages().Select(d => d.LanguageLabel));
    }

    [Fact]
    public void TranslateReplacesEveryTextKeepingItsFormatAndCountsCharacters()
    {
        Shape text = new Shape("Hello world\rThe house is good");
        text.TextFrame2.Font.Bold = MsoTriState.msoTrue;
        ActionSetting click = text.TextFrame.ActionSettings[PpMouseActivation.ppMouseClick];
        click.Hyperlink.Address = "https://example.test/";
        click.Action = PpActionType.ppActionHyperlink;
        Shape group = new Shape { Type = MsoShapeType.msoGroup };
        group.GroupItems.Add(new Shape("good morning"));
        Shape table = new Shape { Type = MsoShapeType.msoTable, Table = new Table() };
        table.Table.Rows.Add(new Row { Cells = { new Cell { Shape = new Shape("good price") } } });
        Shape art = new Shape { HasSmartArt = MsoTriState.msoTrue, SmartArt = new SmartArt() };
        art.SmartArt.AllNodes.Add(new SmartArtNode { TextFrame2 = new Microsoft.Office.Core.TextFrame2("team") });
        Slide slide = Slide(text, group, table, art);
        slide.NotesPage.Shapes.Add(Notes("the notes"));
        Application app = App(slide);
        string user = NewUser();

        Addin().GetTranslateService(app).Translate();
        SignIn(user);
        TranslateDialog dialog = Dialog<TranslateDialog>();
        // The entries are saved while the translate dialog is open, after sign-in, so they already
        // exist when OK starts the translation.
        Assert.True(new TranslateDictService().Save(new TranslationDictBase
        {
            Text = "house",
            OriginalLanguage = "English",
            Translations = [new TranslationDictTranslation { Language = "German", Text = "Gebäude" }]
        }));
        // an entry with no German text stays as it is
        Assert.True(new TranslateDictService().Save(new TranslationDictBase
        {
            Text = "price",
            OriginalLanguage = "English",
            Translations = [new TranslationDictTranslation { Language = "French", Text = "prix" }]
        }));
        On(dialog, () => ((CheckBox)dialog.Controls["notes"]).Checked = true);
        Accept(dialog);
        WaitGone<TranslateProgressDialog>();

        // house takes the dictionary's German Gebäude, and the second paragraph stays a separate
        // paragraph.
        Assert.Equal("Hallo Welt\rDas Gebäude ist gut", text.TextFrame.TextRange.Text);
        // Group items, table cells, SmartArt nodes and, since notes were chosen, the notes body
        // placeholder are all translated.
        Assert.Equal(["gut Morgen", "gut price", "Mannschaft", "das Notizen"],
            [group.GroupItems[0].TextFrame.TextRange.Text, table.Table.Rows[0].Cells[0].Shape.TextFrame.TextRange.Text,
             art.SmartArt.AllNodes[0].TextFrame2.TextRange.Text, slide.NotesPage.Shapes[0].TextFrame.TextRange.Text]);
        Assert.Equal(MsoTriState.msoTrue, text.TextFrame2.TextRange.Font.Bold);
        Assert.Equal("https://example.test/", click.Hyperlink.Address);
        Assert.Equal(PpActionType.ppActionHyperlink, click.Action);
        // The translated text box ends up set to shrink its text to fit the shape.
        Assert.Equal(MsoAutoSize.msoAutoSizeTextToFitShape, text.TextFrame2.AutoSize);
        // hello world, the @0 is good, good morning, good @0, team, the notes
        Assert.Equal(11 + 14 + 12 + 7 + 4 + 9, UsedChars());
        // the translation API is not sent the bearer token of the add-in's own service
        Assert.All(Service.TranslateAuthorizations, Assert.Null);
    }

    [Fact]
    public void UppercaseComesBackUppercaseAndWhatNeedsNoTranslationIsLeftAlone()
    {
        Shape upper = new Shape("GOOD MORNING");
        Shape german = new Shape("Haus und Welt");
        Shape symbol = new Shape("\uE000");
        Slide slide = Slide(upper, german, symbol);
        slide.NotesPage.Shapes.Add(Notes("the notes"));
        Application app = App(slide);

        string stats = Translate(app, NewUser(), notes: false);

        // A new user has used nothing of the 500000 characters before translating.
        Assert.Equal("Used 0, remaining 500000 of 500000 characters", stats);
        Assert.Equal(["GUT MORGEN", "Haus und Welt", "\uE000", "the notes"],
            new[] { upper, german, symbol, slide.NotesPage.Shapes[0] }.Select(s => s.TextFrame.TextRange.Text));
        // The translated shape ends with word wrap on; the untranslated German one has it off.
        Assert.Equal(MsoTriState.msoTrue, upper.TextFrame.WordWrap);
        Assert.Equal(MsoTriState.msoFalse, german.TextFrame.WordWrap);
        // good morning and Haus und Welt are sent; the lone private-use character is not
        Assert.Equal(12 + 13, UsedChars());
    }

    [Fact]
    public void RefusedOrCancelledSignInGivesNoToken()
    {
        Addin();
        // An empty password gives a null token.
        Assert.Null(Token(NewUser(), password: ""));
        // With an empty user name no request is made at all, and AccessToken returns null right
        // after OK.
        Assert.Null(Token("", password: ""));
        // Cancelling the sign-in dialog also gives null.
        System.Threading.Tasks.Task<string> token = System.Threading.Tasks.Task.Run(() => LoginService.Instance.AccessToken);
        CancelSignIn();
        Assert.Null(token.Result);
    }
}
