// Stands in for the System.Windows.Forms.WebBrowser control (the browser engine), which never
// completes a document under Mono: setting Url reads the html file and runs the page's
// <script> elements in Jint, a JavaScript interpreter, with ObjectForScripting as window.external.

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Jint;
using Jint.Native;
using Jint.Runtime;

namespace JINTBROWSER
{
    /// <summary>
    /// A plain control with the part of the WebBrowser surface that a script-hosting form uses:
    /// <see cref="Url"/>, <see cref="ObjectForScripting"/>, <see cref="ReadyState"/>,
    /// <see cref="DocumentCompleted"/> and <see cref="Document"/>.InvokeScript. It shows nothing.
    /// </summary>
    public class JintBrowser : Control
    {
        // How often one function may appear on the call stack at once. Measured under Mono on the
        // main thread, a simple recursive function overflows the native stack at about 2,600 levels;
        // 500 leaves room for mutual recursion and for heavier frames.
        private const int MaxRecursionDepth = 500;

        private static readonly Regex ScriptElement = new Regex(
            @"<script\b(?<attrs>[^>]*)>(?<code>.*?)</script\s*>",
            RegexOptions.IgnoreCase | RegexOptions.Singleline | RegexOptions.CultureInvariant);

        private static readonly Regex TypeAttribute = new Regex(
            @"\btype\s*=\s*(?:""(?<v>[^""]*)""|'(?<v>[^']*)'|(?<v>[^\s>]+))",
            RegexOptions.IgnoreCase | RegexOptions.CultureInvariant);

        private static readonly Regex SrcAttribute = new Regex(
            @"\bsrc\s*=", RegexOptions.IgnoreCase | RegexOptions.CultureInvariant);

        private Uri _url;
        private object _objectForScripting;
        private WebBrowserReadyState _readyState = WebBrowserReadyState.Uninitialized;
        private Engine _engine;
        private JintDocument _document;
        private Timer _completionTimer;
        private Uri _pendingCompletion;

        /// <summary>
        /// Raised once a page has been loaded and its scripts have run. As in a browser it is raised
        /// later from the message loop (a Windows Forms timer, so Application.DoEvents delivers it),
        /// never from inside the Url setter, so a handler added right after setting Url still gets it.
        /// </summary>
        public event WebBrowserDocumentCompletedEventHandler DocumentCompleted;

        /// <summary>
        /// The page's location. Setting it loads the page: a file: address is read, its inline
        /// &lt;script&gt; elements run in a fresh JavaScript engine, ReadyState becomes Complete and
        /// DocumentCompleted follows from the message loop. Any other address, or a file that cannot be
        /// read, gives an empty page (as a browser shows its error page), which completes the same way.
        /// </summary>
        [Bindable(true)]
        [DefaultValue(null)]
        public Uri Url
        {
            get { return _url; }
            set
            {
                _url = value;
                Navigate(value);
            }
        }

        /// <summary>
        /// The object that page scripts reach as window.external. Its public methods and properties
        /// can be called from script; JavaScript numbers, strings and booleans are converted to the
        /// parameter types. It may be set before or after Url.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public object ObjectForScripting
        {
            get { return _objectForScripting; }
            set
            {
                _objectForScripting = value;
                if (_engine != null)
                {
                    _engine.SetValue("external", value);
                }
            }
        }

        /// <summary>Uninitialized before the first page, Complete once a page has loaded.</summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public WebBrowserReadyState ReadyState
        {
            get { return _readyState; }
        }

        /// <summary>The loaded page, through which its script functions are called; null before the first page.</summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public JintDocument Document
        {
            get { return _document; }
        }

        private void Navigate(Uri url)
        {
            CancelPendingCompletion();
            DisposeEngine();
            _readyState = WebBrowserReadyState.Loading;

            var engine = CreateEngine();
            _engine = engine;
            _document = new JintDocument(engine, url);

            string html = ReadPage(url);
            if (html != null)
            {
                foreach (string code in ScriptTexts(html))
                {
                    try
                    {
                        engine.Execute(code, url == null ? "about:blank" : url.OriginalString);
                    }
                    catch (Exception ex)
                    {
                        // A browser reports the error and goes on with the next script element.
                        _document.ReportLoadError(ex);
                    }
                }
            }

            _readyState = WebBrowserReadyState.Complete;
            ScheduleCompletion(url);
        }

        private Engine CreateEngine()
        {
            var engine = new Engine(options =>
            {
                // A CLR exception thrown by an ObjectForScripting member becomes a JavaScript error
                // that the script's try/catch receives, with the exception's Message as err.message.
                options.CatchClrExceptions();
                // Runaway recursion must end in an error, not in a native stack overflow, which under
                // Mono can end the whole program (Jint's stack-measuring guard does not work there).
                // Jint stops it with an error that the script cannot catch; InvokeScript reports it.
                options.LimitRecursion(MaxRecursionDepth);
            });

            // The global object plays the browser window: window.external, window.foo and a bare
            // foo all reach the same thing.
            engine.SetValue("window", engine.Global);
            engine.SetValue("self", engine.Global);
            engine.SetValue("external", _objectForScripting);
            return engine;
        }

        private static string ReadPage(Uri url)
        {
            if (url == null || !url.IsAbsoluteUri || !url.IsFile)
            {
                return null;
            }
            return File.Exists(url.LocalPath) ? File.ReadAllText(url.LocalPath) : null;
        }

        /// <summary>The text of each inline script element, in page order, as a browser runs them.</summary>
        internal static IEnumerable<string> ScriptTexts(string html)
        {
            foreach (Match m in ScriptElement.Matches(html))
            {
                string attrs = m.Groups["attrs"].Value;
                if (SrcAttribute.IsMatch(attrs))
                {
                    continue;
                }
                Match type = TypeAttribute.Match(attrs);
                if (type.Success)
                {
                    string t = type.Groups["v"].Value.Trim().ToLowerInvariant();
                    if (t.Length > 0 && t.IndexOf("javascript", StringComparison.Ordinal) < 0
                        && t.IndexOf("ecmascript", StringComparison.Ordinal) < 0 && t != "module")
                    {
                        continue;
                    }
                }
                yield return m.Groups["code"].Value;
            }
        }

        private void ScheduleCompletion(Uri url)
        {
            _pendingCompletion = url ?? new Uri("about:blank");
            if (_completionTimer == null)
            {
                _completionTimer = new Timer { Interval = 1 };
                _completionTimer.Tick += OnCompletionTimerTick;
            }
            _completionTimer.Start();
        }

        private void CancelPendingCompletion()
        {
            _pendingCompletion = null;
            if (_completionTimer != null)
            {
                _completionTimer.Stop();
            }
        }

        private void OnCompletionTimerTick(object sender, EventArgs e)
        {
            _completionTimer.Stop();
            Uri url = _pendingCompletion;
            _pendingCompletion = null;
            if (url != null)
            {
                OnDocumentCompleted(new WebBrowserDocumentCompletedEventArgs(url));
            }
        }

        /// <summary>Raises <see cref="DocumentCompleted"/>.</summary>
        protected virtual void OnDocumentCompleted(WebBrowserDocumentCompletedEventArgs e)
        {
            WebBrowserDocumentCompletedEventHandler handler = DocumentCompleted;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        private void DisposeEngine()
        {
            if (_document != null)
            {
                _document.Detach();
                _document = null;
            }
            if (_engine != null)
            {
                Engine old = _engine;
                _engine = null;
                old.Dispose();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                CancelPendingCompletion();
                if (_completionTimer != null)
                {
                    _completionTimer.Dispose();
                    _completionTimer = null;
                }
                DisposeEngine();
                _readyState = WebBrowserReadyState.Uninitialized;
            }
            base.Dispose(disposing);
        }
    }
}
