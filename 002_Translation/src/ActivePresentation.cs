/*
 * Wraps a PowerPoint Application and reads what the user is working on in the active window: the
 * active presentation, the current slide or slide range, text ranges, shapes and chart shapes.
 * Only the application reference is stored, so every method queries PowerPoint again through COM
 * on each call. The selection methods branch on the window's selection type. When nothing is
 * selected in Normal view, the slide methods activate the slide pane, which changes the user's
 * focus. The list-returning methods return null rather than an empty list when nothing matches, so
 * callers must check for null.
 */
using Microsoft.Office.Core;
using Microsoft.Office.Interop.PowerPoint;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using Shape = Microsoft.Office.Interop.PowerPoint.Shape;

namespace Translation
{
    /// <summary>
    /// Get access to Office Presentation
    /// </summary>
    [Serializable]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public class ActivePresentation
    {
        /// <summary>
        /// Current PowerPoint application
        /// </summary>
        private readonly Application _application;

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivePresentation" /> class.
        /// </summary>
        /// <param name="app">The application.</param>
        public ActivePresentation(Application app)
        {
            // The reference is stored as given, with no null check; every later method
            // dereferences it.
            _application = app;
        }

        /// <summary>
        /// Get active presentation.
        /// </summary>
        /// <returns>PowerPoint.Presentation</returns>
        public Presentation GetActivePresentation()
        {
            // When the open-presentation count is zero, null is returned and ActivePresentation is
            // never read.
            if (_application.Presentations.Count > 0)
            {
                return _application.ActivePresentation;
            }

            return null;
        }

        /// <summary>
        /// Get selected Slide.
        /// </summary>
        /// <returns>PowerPoint.Slide object</returns>
        public Slide GetSelectedSlide()
        {
            // Reads ActivePresentation and ActiveWindow directly, so an open presentation and
            // window are a precondition; a presentation with zero slides returns null.
            if (_application.ActivePresentation.Slides.Count > 0)
            {
                // Any selection type other than none means the view has a current slide, so that
                // slide is returned.
                if (_application.ActiveWindow.Selection.Type != PpSelectionType.ppSelectionNone)
                {
                    return _application.ActiveWindow.View.Slide;
                }

                // With nothing selected, only Normal view gets the pane fallback; any other view
                // with no selection returns null.
                if (_application.ActiveWindow.ViewType == PpViewType.ppViewNormal)
                {
                    // Normal view holds several panes; the first one whose view type is the slide
                    // editing view is chosen.
                    Pane slidePane = _application.ActiveWindow.Panes.OfType<Pane>().FirstOrDefault(x => x.ViewType == PpViewType.ppViewSlide);
                    if (slidePane != null)
                    {
                        // Activating the pane moves focus to the editing area so that View.Slide
                        // refers to the slide shown there; this is a visible change in the user's
                        // window.
                        slidePane.Activate();
                        return _application.ActiveWindow.View.Slide;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Get selected Slides.
        /// </summary>
        /// <returns>PowerPoint.SlidesRange</returns>
        // ReSharper disable once UnusedMember.Global
        public SlideRange GetSelectedSlides()
        {
            // Same branching as GetSelectedSlide, but it returns the selection's SlideRange, which
            // can hold several slides when they are selected as thumbnails.
            if (_application.ActivePresentation.Slides.Count > 0)
            {
                if (_application.ActiveWindow.Selection.Type != PpSelectionType.ppSelectionNone)
                {
                    return _application.ActiveWindow.Selection.SlideRange;
                }

                if (_application.ActiveWindow.ViewType == PpViewType.ppViewNormal)
                {
                    Pane slidePane = _application.ActiveWindow.Panes.OfType<Pane>().FirstOrDefault(x => x.ViewType == PpViewType.ppViewSlide);
                    if (slidePane != null)
                    {
                        slidePane.Activate();
                        return _application.ActiveWindow.Selection.SlideRange;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Get all slides in active presentation.
        /// </summary>
        /// <returns>PowerPoint.Slides</returns>
        public Slides GetAllSlides()
        {
            // Returns the live Slides collection of the active presentation, with no check that a
            // presentation is open.
            return _application.ActivePresentation.Slides;
        }

        /// <summary>
        /// Reference to selected text range.
        /// </summary>
        /// <returns>PowerPoint.TextRange</returns>
        public TextRange GetSelectedTextRange()
        {
            // Only text and shape selections produce a range; a slide selection or an empty
            // selection falls through to null.
            DocumentWindow win = _application.ActiveWindow;
            if (win.Selection.Type == PpSelectionType.ppSelectionText)
            {
                TextRange textRange = win.Selection.TextRange;
                // A Count of zero means an insertion point with nothing highlighted, so the whole
                // text of the containing shape is used instead; a cursor placed in a title returns
                // the title's full text.
                return textRange.Count == 0 ? win.Selection.ShapeRange.TextFrame.TextRange : textRange;
            }

            if (win.Selection.Type == PpSelectionType.ppSelectionShapes)
            {
                // Returns the first shape in selection order that has a text frame; pictures are
                // skipped and later text shapes are ignored.
                foreach (Shape shape in win.Selection.ShapeRange)
                {
                    if (shape is { HasTextFrame: MsoTriState.msoTrue })
                    {
                        return shape.TextFrame.TextRange;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Gets the selected text ranges.
        /// </summary>
        /// <returns>List of text ranges</returns>
        public List<TextRange> GetSelectedTextRanges()
        {
            // Collects ranges instead of stopping at the first one: a text selection adds one
            // range, and a shape selection adds one range per text-bearing shape.
            List<TextRange> result = [];
            DocumentWindow win = _application.ActiveWindow;
            if (win.Selection.Type == PpSelectionType.ppSelectionText)
            {
                TextRange textRange = win.Selection.TextRange;
                if (textRange.Count == 0)
                {
                    textRange = win.Selection.ShapeRange.TextFrame.TextRange;
                }

                result.Add(textRange);
            }

            // The two selection-type checks exclude each other, so at most one branch adds to the
            // result.
            if (win.Selection.Type == PpSelectionType.ppSelectionShapes)
            {
                foreach (Shape shape in win.Selection.ShapeRange)
                {
                    if (shape is { HasTextFrame: MsoTriState.msoTrue })
                    {
                        result.Add(shape.TextFrame.TextRange);
                    }
                }
            }

            // An empty result becomes null; selecting only a picture returns null, not an empty
            // list.
            return result.Count > 0 ? result : null;
        }

        /// <summary>
        /// Gets the selected shapes.
        /// </summary>
        /// <returns>List of shapes</returns>
        public List<Shape> GetSelectedShapes()
        {
            List<Shape> result = [];
            DocumentWindow win = _application.ActiveWindow;

            if (win.Selection.Type == PpSelectionType.ppSelectionShapes)
            {
                foreach (Shape shape in win.Selection.ShapeRange)
                {
                    if (shape != null)
                    {
                        result.Add(shape);
                    }
                }
            }

            // Null when the selection is not of shapes or contains no non-null shape.
            return result.Count > 0 ? result : null;
        }

        /// <summary>
        /// Get list of selected shapes that are charts.
        /// </summary>
        /// <returns>List of chart shapes</returns>
        public List<Shape> GetSelectedCharts()
        {
            List<Shape> result = [];
            DocumentWindow win = _application.ActiveWindow;

            if (win.Selection.Type == PpSelectionType.ppSelectionShapes)
            {
                foreach (Shape shape in win.Selection.ShapeRange)
                {
                    // The property pattern skips null entries and keeps only shapes whose HasChart
                    // is msoTrue.
                    if (shape is { HasChart: MsoTriState.msoTrue })
                    {
                        result.Add(shape);
                    }
                }
            }

            return result.Count > 0 ? result : null;
        }
    }
}
