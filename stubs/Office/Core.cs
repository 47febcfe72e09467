// Stand-in for the presentation program's shared Office object model (Microsoft.Office.Core),
// which the host hands to the add-in: plain in-memory objects with only the members that the
// add-in, its example and its tests use.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Microsoft.Office.Core
{
    /// <summary>
    /// msoTrue is 1 in this stub, and the enum has only these two members. In Office, msoTrue is -1
    /// and the enum has further members such as msoMixed, so code that casts a MsoTriState to or
    /// from a number behaves differently here.
    /// </summary>
    public enum MsoTriState { msoFalse, msoTrue }

    public enum MsoShapeType { msoAutoShape, msoTextBox, msoGroup, msoTable, msoPlaceholder, msoSmartArt }

    public enum MsoAutoSize { msoAutoSizeNone, msoAutoSizeShapeToFitText, msoAutoSizeTextToFitShape }

    /// <summary>A text held as one string of paragraphs split on "\r".</summary>
    public abstract class Text
    {
        public abstract string Value { get; set; }

        public string[] Paragraphs() => Value.Split('\r');

        public void SetParagraph(int index, string text)
        {
            string[] paragraphs = Paragraphs();
            paragraphs[index] = text;
            Value = string.Join("\r", paragraphs);
        }
    }

    public class PlainText : Text
    {
        public PlainText(string value) => Value = value;

        public override string Value { get; set; }
    }

    public class ColorFormat
    {
        public int RGB { get; set; }
        public float TintAndShade { get; set; }
    }

    public class FillFormat
    {
        public ColorFormat BackColor { get; } = new ColorFormat { RGB = 0xFFFFFF };
    }

    public class Font2
    {
        public float Spacing { get; set; }
        public MsoTriState Bold { get; set; }
        public FillFormat Fill { get; } = new FillFormat();
    }

    public class TextFrame
    {
    }

    public class TextFrame2
    {
        public TextFrame2(Text text) => Text = text;

        public TextFrame2(string text) : this(new PlainText(text))
        {
        }

        internal Text Text { get; }
        public Font2 Font { get; } = new Font2();
        public MsoAutoSize AutoSize { get; set; }
        public MsoTriState WordWrap { get; set; }
        public TextRange2 TextRange => new TextRange2(this, -1);
    }

    /// <summary>The whole text of a frame, or one of its paragraphs.</summary>
    public class TextRange2
    {
        private readonly TextFrame2 _frame;
        private readonly int _paragraph;

        internal TextRange2(TextFrame2 frame, int paragraph)
        {
            _frame = frame;
            _paragraph = paragraph;
        }

        public string Text
        {
            get => _paragraph < 0 ? _frame.Text.Value : _frame.Text.Paragraphs()[_paragraph];
            set
            {
                if (_paragraph < 0)
                {
                    _frame.Text.Value = value;
                }
                else
                {
                    _frame.Text.SetParagraph(_paragraph, value);
                }
            }
        }

        public Font2 Font => _frame.Font;

        /// <summary>The paragraphs; (-1, -1) gives them all.</summary>
        public IEnumerable<TextRange2> this[int start, int length] =>
            Enumerable.Range(0, _frame.Text.Paragraphs().Length).Select(i => new TextRange2(_frame, i)).ToList();
    }

    public class SmartArtNode
    {
        public TextFrame2 TextFrame2 { get; set; }
    }

    public class SmartArt
    {
        public List<SmartArtNode> AllNodes { get; } = [];
    }
}
