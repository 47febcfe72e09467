// Stand-in for the presentation program's object model (Microsoft.Office.Interop.PowerPoint),
// which the host hands to the add-in: plain in-memory objects with only the members that the
// add-in, its example and its tests use. A shape's TextFrame and TextFrame2 see one text.
using Microsoft.Office.Core;
using System.Collections.Generic;
using System.Linq;

namespace Microsoft.Office.Interop.PowerPoint
{
    public enum PpSelectionType { ppSelectionNone, ppSelectionSlides, ppSelectionShapes, ppSelectionText }

    /// <summary>
    /// Both members are numbered from 0 in this stub. In PowerPoint, ppViewSlide is 1 and
    /// ppViewNormal is 9, so numeric view types do not carry over.
    /// </summary>
    public enum PpViewType { ppViewNormal, ppViewSlide }

    public enum PpPlaceholderType { ppPlaceholderTitle, ppPlaceholderBody }

    public enum PpMouseActivation { ppMouseClick, ppMouseOver }

    public enum PpActionType { ppActionNone, ppActionHyperlink, ppActionMixed }

    public class Application
    {
        public List<Presentation> Presentations { get; } = [];
        /// <summary>
        /// This gives the presentation added last, or null when the list is empty. PowerPoint gives
        /// the presentation in the active window and raises an error when no presentation is open.
        /// </summary>
        public Presentation ActivePresentation => Presentations.LastOrDefault();
        public DocumentWindow ActiveWindow { get; } = new DocumentWindow();
    }

    public class Presentation
    {
        public string Name { get; set; }
        public Slides Slides { get; } = [];
    }

    /// <summary>
    /// As a List, this collection and the other collections in this stub are indexed from 0.
    /// PowerPoint's collections are indexed from 1.
    /// </summary>
    public class Slides : List<Slide>
    {
    }

    public class SlideRange : List<Slide>
    {
    }

    public class Slide
    {
        public Shapes Shapes { get; } = [];
        public NotesPage NotesPage { get; } = new NotesPage();
    }

    public class NotesPage
    {
        public Shapes Shapes { get; } = [];
    }

    public class Shapes : List<Shape>
    {
    }

    public class ShapeRange : List<Shape>
    {
        public TextFrame TextFrame => this.First().TextFrame;
    }

    public class PlaceholderFormat
    {
        public PpPlaceholderType Type { get; set; }
    }

    public class Shape
    {
        /// <summary>A shape with no text, such as a group, a table or a SmartArt graphic.</summary>
        public Shape()
        {
        }

        /// <summary>A text box holding this text.</summary>
        public Shape(string text)
        {
            Type = MsoShapeType.msoTextBox;
            HasTextFrame = MsoTriState.msoTrue;
            TextFrame = new TextFrame(text);
            TextFrame2 = new TextFrame2(TextFrame);
        }

        public MsoShapeType Type { get; set; } = MsoShapeType.msoAutoShape;
        public MsoTriState HasTextFrame { get; set; }
        public MsoTriState HasTable { get; set; }
        public MsoTriState HasSmartArt { get; set; }
        public MsoTriState HasChart { get; set; }
        public TextFrame TextFrame { get; }
        public TextFrame2 TextFrame2 { get; }
        public Shapes GroupItems { get; } = [];
        public Table Table { get; set; }
        public SmartArt SmartArt { get; set; }
        public PlaceholderFormat PlaceholderFormat { get; set; }
    }

    public class Table
    {
        public List<Row> Rows { get; } = [];
    }

    public class Row
    {
        public List<Cell> Cells { get; } = [];
    }

    public class Cell
    {
        public Shape Shape { get; set; }
    }

    public class TextFrame : Text
    {
        public TextFrame(string text) => Value = text;

        public override string Value { get; set; }
        public MsoTriState HasText => string.IsNullOrEmpty(Value) ? MsoTriState.msoFalse : MsoTriState.msoTrue;
        public MsoTriState WordWrap { get; set; }
        public Font Font { get; } = new Font();
        public Dictionary<PpMouseActivation, ActionSetting> ActionSettings { get; } = new()
        {
            [PpMouseActivation.ppMouseClick] = new ActionSetting(),
            [PpMouseActivation.ppMouseOver] = new ActionSetting()
        };

        public TextRange TextRange => new TextRange(this, -1, 0, Value.Length);
    }

    public class TextFrame2 : Microsoft.Office.Core.TextFrame2
    {
        public TextFrame2(TextFrame frame) : base(frame)
        {
        }
    }

    /// <summary>A frame's whole text, one of its paragraphs, or the characters from start.</summary>
    public class TextRange
    {
        private readonly TextFrame _frame;
        private readonly int _paragraph;
        private readonly int _start;
        private readonly int _length;

        internal TextRange(TextFrame frame, int paragraph, int start, int length)
        {
            _frame = frame;
            _paragraph = paragraph;
            _start = start;
            _length = length;
        }

        public string Text
        {
            get => _paragraph >= 0 ? _frame.Paragraphs()[_paragraph] : _frame.Value.Substring(_start, _length);
            set
            {
                if (_paragraph >= 0)
                {
                    _frame.SetParagraph(_paragraph, value);
                }
                else
                {
                    _frame.Value = _frame.Value.Substring(0, _start) + value + _frame.Value.Substring(_start + _length);
                }
            }
        }

        public int Count => Text.Length;
        public Font Font => _frame.Font;
        public Dictionary<PpMouseActivation, ActionSetting> ActionSettings => _frame.ActionSettings;

        /// <summary>The paragraphs; (-1, -1) gives them all.</summary>
        public IEnumerable<TextRange> Paragraphs(int start, int length) =>
            Enumerable.Range(0, _frame.Paragraphs().Length).Select(i => new TextRange(_frame, i, 0, 0)).ToList();

        /// <summary>The characters from start (1-based) on, as a selection gives them.</summary>
        public TextRange Characters(int start, int length) => new TextRange(_frame, -1, start - 1, length);
    }

    public class Font
    {
        public ColorFormat Color { get; } = new ColorFormat();
    }

    public class ActionSetting
    {
        public PpActionType Action { get; set; }
        public Hyperlink Hyperlink { get; } = new Hyperlink();
    }

    public class Hyperlink
    {
        public string Address { get; set; }
        public string SubAddress { get; set; }
    }

    public class DocumentWindow
    {
        public Selection Selection { get; set; } = new Selection();
        public View View { get; } = new View();
        public PpViewType ViewType { get; set; } = PpViewType.ppViewNormal;
        public List<Pane> Panes { get; } = [new Pane()];
    }

    public class View
    {
        public Slide Slide { get; set; }
    }

    public class Pane
    {
        public PpViewType ViewType { get; set; } = PpViewType.ppViewSlide;

        /// <summary>
        /// This method does nothing in this stub, whereas in PowerPoint it makes this pane the
        /// active one.
        /// </summary>
        public void Activate()
        {
        }
    }

    public class Selection
    {
        public PpSelectionType Type { get; set; }
        public SlideRange SlideRange { get; set; }
        public ShapeRange ShapeRange { get; set; }
        public TextRange TextRange { get; set; }
    }
}
