/*
 * Starts one server for the whole test run on a loopback port found free, and gives helpers to
 * build presentations, point the add-in at the server and act as a user. The dialogs are found by
 * polling the visible open forms, and they are changed through Invoke on each form's thread. A
 * typical step starts an add-in call and waits for its dialog with Dialog or Press. It then sets
 * controls by Name and clicks the accept button.
 */
using Microsoft.Office.Core;
using Microsoft.Office.Interop.PowerPoint;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using Translation.Dialog;

namespace Translation.Tests;

/// <summary>Plays the host: the stand-in server on a free port, presentations, and a user at the dialogs.</summary>
public static class Host
{
    public static Server.Program Service;

    /// <summary>
    /// The type's static initialization runs StartServer once, which also sets Service.
    /// </summary>
    public static readonly string Address = StartServer();

    private static string StartServer()
    {
        // Port 0 lets the system pick a free port, and the listener is stopped so the server can
        // bind that port next.
        TcpListener free = new TcpListener(IPAddress.Loopback, 0);
        free.Start();
        int port = ((IPEndPoint)free.LocalEndpoint).Port;
        free.Stop();
        Service = new Server.Program(port, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "glossary.txt"));
        // A background thread does not keep the test process alive after the tests end.
        new Thread(Service.Run) { IsBackground = true }.Start();
        return $"http://127.0.0.1:{port}";
    }

    /// <summary>The add-in as the host loads it, pointed at the stand-in server.</summary>
    public static Translation Addin()
    {
        Translation addin = new Translation();
        addin.SetBaseUrl(Address + "/api/", Address);
        // The translation address is a static field, so setting it here applies to every add-in in
        // the process.
        SolvoliaService.TRANSLATE_DEEPL_API = Address + "/translate";
        return addin;
    }

    /// <summary>
    /// A fresh user name on each call keeps each test's character usage separate.
    /// </summary>
    public static string NewUser() => "user" + Guid.NewGuid().ToString("N");

    public static Application App(params Slide[] slides)
    {
        Application app = new Application();
        Presentation presentation = new Presentation { Name = "deck.pptx" };
        presentation.Slides.AddRange(slides);
        app.Presentations.Add(presentation);
        return app;
    }

    public static Slide Slide(params Shape[] shapes)
    {
        Slide slide = new Slide();
        slide.Shapes.AddRange(shapes);
        return slide;
    }

    public static Shape Notes(string text) => new Shape(text)
    {
        Type = MsoShapeType.msoPlaceholder,
        PlaceholderFormat = new PlaceholderFormat { Type = PpPlaceholderType.ppPlaceholderBody }
    };

    public static void Select(Application app, Shape shape, string text)
    {
        // Characters is 1-based, so selecting "ne" in "one" gives IndexOf 1 and then Characters(2,
        // 2).
        app.ActiveWindow.Selection = new Selection
        {
            Type = PpSelectionType.ppSelectionText,
            ShapeRange = [shape],
            TextRange = shape.TextFrame.TextRange.Characters(shape.TextFrame.TextRange.Text.IndexOf(text) + 1, text.Length)
        };
    }

    public static List<Form> Forms()
    {
        while (true)
        {
            try
            {
                // OpenForms can change while it is enumerated from another thread, which throws
                // InvalidOperationException; the loop then simply retries.
                return System.Windows.Forms.Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToList();
            }
            catch (InvalidOperationException)
            {
            }
        }
    }

    public static T Wait<T>(Func<T> find, int seconds = 20) where T : class
    {
        // The loop polls every 20 ms until find returns non-null, and returns null once the time
        // runs out.
        for (DateTime end = DateTime.Now.AddSeconds(seconds); DateTime.Now < end; Thread.Sleep(20))
        {
            T found = find();
            if (found != null)
            {
                return found;
            }
        }

        return null;
    }

    public static T Dialog<T>() where T : Form =>
        Wait(() => Forms().OfType<T>().FirstOrDefault()) ?? throw new TimeoutException(typeof(T).Name);

    /// <summary>Waits for a dialog of this kind to show, if it does, and then to close.</summary>
    public static void WaitGone<T>() where T : Form
    {
        Wait(() => Forms().OfType<T>().FirstOrDefault(), 5);
        // The first wait gives up after 5 seconds if the dialog never appears; the second waits up
        // to 20 seconds for it to be gone.
        Wait(() => Forms().OfType<T>().Any() ? null : "gone");
    }

    public static void On(Form form, Action act) => form.Invoke(act);

    public static void Accept(Form form) => On(form, () => ((Button)form.AcceptButton).PerformClick());

    public static void SignIn(string user, string password = "secret")
    {
        LoginDialog dialog = Dialog<LoginDialog>();
        On(dialog, () =>
        {
            dialog.Controls["userName"].Text = user;
            dialog.Controls["password"].Text = password;
        });
        Accept(dialog);
    }

    public static void CancelSignIn()
    {
        LoginDialog dialog = Dialog<LoginDialog>();
        On(dialog, () => ((Button)dialog.CancelButton).PerformClick());
    }

    /// <summary>The token, signing in as user when the add-in asks.</summary>
    public static string Token(string user, string password = "secret")
    {
        // AccessToken blocks while it shows the sign-in dialog, so it runs on a worker thread
        // while this thread fills that dialog in.
        Task<string> token = Task.Run(() => LoginService.Instance.AccessToken);
        SignIn(user, password);
        return token.Result;
    }

    /// <summary>The message box on screen, if any.</summary>
    public static Form OpenBox() => Forms().FirstOrDefault(f => f.GetType().Name == "MessageBoxForm");

    /// <summary>Presses a button of the next message box.</summary>
    public static void Press(string button)
    {
        Form box = Wait(OpenBox) ?? throw new TimeoutException("message box");
        On(box, () => box.Controls.OfType<Button>().First(b => b.Text == button).PerformClick());
        // The wait lasts until the pressed box is no longer among the visible forms, so the next
        // Press cannot find the same box again.
        Wait(() => Forms().Contains(box) ? null : "gone");
    }
}
