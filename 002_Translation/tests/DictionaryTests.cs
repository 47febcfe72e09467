/*
 * Drives the add-in through its dialogs as a user would, against the server started by Host, and
 * checks the enterprise dictionary afterwards. The add and delete commands are followed by waits
 * for their forms and message boxes. Each test then answers them from the test thread.
 */
using Microsoft.Office.Core;
using Microsoft.Office.Interop.PowerPoint;
using System.Linq;
using System.Windows.Forms;
using Translation.Dialog;
using Xunit;
using static Translation.Tests.Host;

namespace Translation.Tests;

public class DictionaryTests
{
    /// <summary>
    /// The lookup uses exact text, unlike the dialog's case-insensitive match, so it shows the text
    /// that was actually stored.
    /// </summary>
    private static TranslationDict Entry(string text) =>
        new TranslateDictService().EnterpriseDictionary.SingleOrDefault(e => e.Text == text);

    [Fact]
    public void AddToDictionaryAddsThenEditsTheSelectedWord()
    {
        Shape shape = new Shape("Hello table\rTABLE");
        Application app = App(Slide(shape));
        // This selects the first occurrence, in "Hello table"; the second paragraph holds the
        // uppercase TABLE used later.
        Select(app, shape, "table");
        Translation addin = Addin();

        addin.AddToDictionary(app);
        // The sign-in dialog is answered first, and only then is the dictionary form awaited.
        SignIn(NewUser());
        DictionaryDialog dialog = Dialog<DictionaryDialog>();
        On(dialog, () =>
        {
            ((ComboBox)dialog.Controls["original"]).SelectedItem = "English";
            dialog.Controls["German"].Text = "Tisch";
        });
        Accept(dialog);
        TranslationDict added = Entry("table");
        Assert.Equal("English", added.OriginalLanguage);
        Assert.Equal(["German:Tisch"], added.Translations.Select(t => t.Language + ":" + t.Text));

        // Selecting TABLE matches the lowercase entry. The form opens in edit mode showing the
        // saved German text, and the stored Id and Text stay those of the first entry.
        Select(app, shape, "TABLE");
        addin.AddToDictionary(app);
        dialog = Dialog<DictionaryDialog>();
        string shown = null;
        On(dialog, () =>
        {
            shown = dialog.Controls["German"].Text;
            dialog.Controls["German"].Text = "Tafel";
            dialog.Controls["French"].Text = "table";
        });
        Accept(dialog);
        Assert.Equal("Tisch", shown);
        TranslationDict edited = Entry("table");
        Assert.Equal(added.Id, edited.Id);
        // Translations come back in the order of the language boxes, German before French.
        Assert.Equal(["German:Tafel", "French:table"], edited.Translations.Select(t => t.Language + ":" + t.Text));
    }

    [Fact]
    public void DeleteFromDictionaryAsksFirst()
    {
        Shape shape = new Shape("alpha gamma");
        Application app = App(Slide(shape));
        Translation addin = Addin();
        Select(app, shape, "alpha");
        addin.GetTranslateDictService().Delete(app);
        // The first delete asks for sign-in; cancelling it brings up a message box that needs OK.
        CancelSignIn();
        Press("OK");

        // Token signs in through a worker thread, so the save below is made as a signed-in user.
        Token(NewUser());
        new TranslateDictService().Save(new TranslationDictBase { Text = "Alpha", OriginalLanguage = "English" });

        addin.GetTranslateDictService().Delete(app);
        // Answering No keeps the entry; the lowercase selection alpha still matched the saved
        // Alpha.
        Press("No");
        Assert.NotNull(Entry("Alpha"));

        addin.GetTranslateDictService().Delete(app);
        Press("Yes");
        Press("OK");
        Assert.Null(Entry("Alpha"));

        Select(app, shape, "gamma");
        addin.GetTranslateDictService().Delete(app);
        // gamma has no entry, so the box that appears has only an OK button.
        Form box = Wait(OpenBox);
        Assert.Equal(["OK"], box.Controls.OfType<Button>().Select(b => b.Text));
        Press("OK");

        app.ActiveWindow.Selection = new Selection();
        addin.GetTranslateDictService().Delete(app);
        // With an empty selection, the delete shows no box within two seconds.
        Assert.Null(Wait(OpenBox, 2));
    }

    [Fact]
    public void ActivePresentationGivesWhatIsSelected()
    {
        // With no presentation open, the call gives null rather than an error.
        Assert.Null(new ActivePresentation(new Application()).GetActivePresentation());
        Shape text = new Shape("one");
        Shape chart = new Shape { HasChart = MsoTriState.msoTrue };
        Slide first = Slide(text, chart);
        Application app = App(first, Slide());
        ActivePresentation presentation = new ActivePresentation(app);
        app.ActiveWindow.View.Slide = first;

        Assert.Same(app.Presentations[0], presentation.GetActivePresentation());
        Assert.Equal(2, presentation.GetAllSlides().Count);
        Assert.Same(first, presentation.GetSelectedSlide());
        Assert.Null(presentation.GetSelectedShapes());

        // The chart comes first in this selection. Only the text shape yields a text range, and
        // only the chart counts as a chart.
        app.ActiveWindow.Selection = new Selection { Type = PpSelectionType.ppSelectionShapes, SlideRange = [first], ShapeRange = [chart, text] };
        Assert.Same(first, presentation.GetSelectedSlides().Single());
        Assert.Equal("one", presentation.GetSelectedTextRange().Text);
        Assert.Equal(["one"], presentation.GetSelectedTextRanges().Select(r => r.Text));
        Assert.Equal([chart, text], presentation.GetSelectedShapes());
        Assert.Same(chart, presentation.GetSelectedCharts().Single());

        Select(app, text, "ne");
        Assert.Equal("ne", presentation.GetSelectedTextRange().Text);
        // A zero-length range, Characters(1, 0), gives the whole text of the shape.
        Select(app, text, "");
        Assert.Equal("one", presentation.GetSelectedTextRange().Text);
    }
}
