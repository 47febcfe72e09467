// The host's part, played by a console program: it builds a stand-in presentation from a text
// file, loads the add-in, runs one command and, when Enter is pressed, prints every slide's text.
// Usage: Example SERVER FILE translate
//        Example SERVER FILE add|delete [TEXT]
// SERVER is the stand-in server's address, such as http://127.0.0.1:5000. In FILE, "[slide]"
// starts a slide, "text: a | b" adds a text box with the paragraphs a and b, "notes: a" sets its
// notes. TEXT is selected where it first stands; without it nothing is selected.
using Microsoft.Office.Core;
using Microsoft.Office.Interop.PowerPoint;
using System;
using System.IO;
using System.Linq;

string server = args[0].TrimEnd('/');
Application app = new Application();
Presentation presentation = new Presentation { Name = Path.GetFileName(args[1]) };
foreach (string line in File.ReadAllLines(args[1]))
{
    string text = line.Substring(line.IndexOf(':') + 1).Trim().Replace(" | ", "\r");
    if (line.StartsWith("[slide]"))
    {
        presentation.Slides.Add(new Slide());
    }
    else if (line.StartsWith("text:"))
    {
        presentation.Slides.Last().Shapes.Add(new Shape(text));
    }
    else if (line.StartsWith("notes:"))
    {
        presentation.Slides.Last().NotesPage.Shapes.Add(new Shape(text)
        {
            Type = MsoShapeType.msoPlaceholder,
            PlaceholderFormat = new PlaceholderFormat { Type = PpPlaceholderType.ppPlaceholderBody }
        });
    }
}

app.Presentations.Add(presentation);
Translation.Translation addin = new Translation.Translation();
addin.SetBaseUrl(server + "/api/", server);
Translation.SolvoliaService.TRANSLATE_DEEPL_API = server + "/translate";

string selected = args.Length > 3 ? args[3] : string.Empty;
foreach (Slide slide in presentation.Slides)
{
    Shape shape = slide.Shapes.FirstOrDefault(s => selected != string.Empty && s.TextFrame.TextRange.Text.Contains(selected));
    if (shape != null && app.ActiveWindow.Selection.Type == PpSelectionType.ppSelectionNone)
    {
        app.ActiveWindow.View.Slide = slide;
        app.ActiveWindow.Selection = new Selection
        {
            Type = PpSelectionType.ppSelectionText,
            SlideRange = [slide],
            ShapeRange = [shape],
            TextRange = shape.TextFrame.TextRange.Characters(shape.TextFrame.TextRange.Text.IndexOf(selected) + 1, selected.Length)
        };
    }
}

switch (args[2])
{
    case "translate":
        addin.GetTranslateService(app).Translate();
        break;
    case "add":
        addin.AddToDictionary(app);
        break;
    case "delete":
        addin.GetTranslateDictService().Delete(app);
        break;
}

Console.WriteLine("Press Enter when the add-in is done.");
Console.ReadLine();
foreach (Slide slide in presentation.Slides)
{
    Console.WriteLine($"Slide {presentation.Slides.IndexOf(slide) + 1}");
    foreach (Shape shape in slide.Shapes.Concat(slide.NotesPage.Shapes))
    {
        Console.WriteLine((shape.Type == MsoShapeType.msoPlaceholder ? "  notes: " : "  text: ") + shape.TextFrame.TextRange.Text.Replace("\r", " | "));
    }
}
