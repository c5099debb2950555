// Stands in for the document of the WebBrowser control (browser engine): InvokeScript calls a
// global function of the page's script, which runs in Jint.

using System;
using Jint;
using Jint.Native;
using Jint.Native.Function;
using Jint.Runtime;

namespace JINTBROWSER
{
    /// <summary>
    /// The page loaded by a <see cref="JintBrowser"/>. Only InvokeScript is offered.
    /// </summary>
    public sealed class JintDocument
    {
        private readonly Uri _url;
        private Engine _engine;
        private string _firstLoadError;

        internal JintDocument(Engine engine, Uri url)
        {
            _engine = engine;
            _url = url;
        }

        /// <summary>
        /// Calls the page's global function <paramref name="scriptName"/> with no arguments and
        /// returns its result as a .NET value (string, double, bool, null, ...).
        /// </summary>
        public object InvokeScript(string scriptName)
        {
            return InvokeScript(scriptName, null);
        }

        /// <summary>
        /// Calls the page's global function <paramref name="scriptName"/> and returns its result as a
        /// .NET value. An error that the script does not catch itself is handed to the page's
        /// window.onerror, as a browser does; if that does not return true (or the page has none), it
        /// is thrown here as a <see cref="JintScriptException"/> and the script stops. The same
        /// exception is thrown when the page has no such function (for instance because its script
        /// did not compile; the message then says why).
        /// </summary>
        public object InvokeScript(string scriptName, object[] args)
        {
            Engine engine = _engine;
            if (engine == null)
            {
                throw new JintScriptException("The page that held '" + scriptName + "' has been replaced or closed.");
            }

            JsValue target = engine.GetValue(scriptName);
            if (!(target is Function))
            {
                string message = "The page has no script function '" + scriptName + "'.";
                if (_firstLoadError != null)
                {
                    message += " Loading the page's script failed: " + _firstLoadError;
                }
                throw new JintScriptException(message);
            }

            try
            {
                JsValue result = engine.Invoke(target, args ?? new object[0]);
                return result.ToObject();
            }
            catch (Exception ex)
            {
                if (ReportError(ex))
                {
                    return null;
                }
                throw new JintScriptException(Describe(ex, true), ex);
            }
        }

        internal void ReportLoadError(Exception ex)
        {
            if (_firstLoadError == null)
            {
                _firstLoadError = Describe(ex, true);
            }
            ReportError(ex);
        }

        internal void Detach()
        {
            _engine = null;
        }

        /// <summary>
        /// Reports an uncaught error as a browser does: to window.onerror(message, source, line,
        /// column, error) if the page defines it, else to the console (standard error).
        /// Returns true when the page's handler says it has dealt with the error.
        /// </summary>
        private bool ReportError(Exception ex)
        {
            string message = Describe(ex, false);
            Engine engine = _engine;
            if (engine != null)
            {
                JsValue handler = engine.GetValue("onerror");
                if (handler is Function)
                {
                    var jsEx = ex as JavaScriptException;
                    int line = jsEx != null ? jsEx.Location.Start.Line : 0;
                    int column = jsEx != null ? jsEx.Location.Start.Column + 1 : 0;
                    JsValue error = jsEx != null ? jsEx.Error : JsValue.FromObject(engine, message);
                    try
                    {
                        JsValue handled = engine.Invoke(handler, message, SourceName, line, column, error);
                        if (handled.IsBoolean() && handled.AsBoolean())
                        {
                            return true;
                        }
                    }
                    catch (Exception)
                    {
                        // An error in the error handler is not reported again.
                    }
                }
            }
            try
            {
                Console.Error.WriteLine("JintBrowser: script error: " + Describe(ex, true));
            }
            catch (Exception)
            {
                // No console to write to.
            }
            return false;
        }

        private string SourceName
        {
            get { return _url == null ? "about:blank" : _url.OriginalString; }
        }

        /// <summary>The error as a browser words it ("TypeError: ..."), optionally with its line and column.</summary>
        private static string Describe(Exception ex, bool withLocation)
        {
            var jsEx = ex as JavaScriptException;
            if (jsEx != null)
            {
                string text = jsEx.Message;
                JsValue error = jsEx.Error;
                if (error != null && error.IsObject())
                {
                    JsValue name = error.AsObject().Get("name");
                    if (name.IsString() && !string.IsNullOrEmpty(name.AsString()))
                    {
                        text = name.AsString() + ": " + text;
                    }
                }
                int line = jsEx.Location.Start.Line;
                if (withLocation && line > 0 && text.IndexOf(":" + line + ":", StringComparison.Ordinal) < 0)
                {
                    text += " (line " + line + ", column " + (jsEx.Location.Start.Column + 1) + ")";
                }
                return text;
            }
            if (ex is RecursionDepthOverflowException)
            {
                return "RangeError: Maximum call stack size exceeded";
            }
            return ex.Message;
        }
    }

    /// <summary>
    /// A page script error that the script did not catch, or a call to a function the page lacks.
    /// </summary>
    public class JintScriptException : Exception
    {
        public JintScriptException(string message) : base(message)
        {
        }

        public JintScriptException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
