/*
 * Brings up the DTM through the frame and hosts its function controls so tests can drive them.
 * StartDtm must run first, since Open, Run and Param all go through Frame. Open replaces the shown
 * window and sets Gui, which HasLabel and Find search. Message boxes go through a hook into
 * Messages, and Dispose closes the opened function, drops the window and clears the hook. WaitFor
 * pumps the message loop so the controls' asynchronous work can finish while a test waits.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using DtmMainLib;
using DtmMainLib.GUI;
using FdtFrame;
using IKS.DTM.PrivateFunctions;

namespace NE107Tests
{
    /// <summary>Starts the program's chain as the frame does and opens functions in a shown window.</summary>
    public class FrameTestBase : IDisposable
    {
        /// <summary>
        /// Folder of the test assembly, used to find the DTM assembly and, in the tests, the info
        /// files.
        /// </summary>
        protected static readonly string InstallPath = Path.GetDirectoryName(typeof(FrameTestBase).Assembly.Location);
        protected CFrame Frame;
        protected CJaldetoActiveXInterface Gui;
        protected readonly List<string> Messages = new List<string>();
        private Form m_window;

        static FrameTestBase()
        {
            // The static constructor runs once, before any instance exists; the value contains the
            // process id, so two test processes get different registry paths.
            Environment.SetEnvironmentVariable("FDT_DTM_REGISTRY", Path.Combine(Path.GetTempPath(), "fdt-registry-" + Process.GetCurrentProcess().Id));
        }

        protected void StartDtm(bool a_online = true, params string[] a_set)
        {
            // Every message is answered with OK and its text is recorded, so tests can assert that
            // none appeared.
            CAppEnvironment.MessageHook = (text, caption, buttons) => { Messages.Add(text); return DialogResult.OK; };
            CFrame.RunComRegistration(Path.Combine(InstallPath, CFrame.DtmAssemblyFile), true);
            Frame = new CFrame();
            Frame.StartDtm();
            // Presets are applied after StartDtm and before Connect, so they are in place when the
            // DTM goes online; an empty set changes nothing.
            foreach (string s in a_set) Frame.SetValue(s);
            if (a_online) Frame.Connect();
        }

        /// <summary>Opens a function in the DTM's GUI control, which sits in a shown window as in the frame.</summary>
        protected object Open(string a_id)
        {
            // Only one window is kept; disposing the old form also disposes the GUI control it
            // held.
            if (m_window != null) m_window.Dispose();
            m_window = new Form { Width = 700, Height = 500 };
            Gui = Frame.CreateGuiControl();
            Gui.Dock = DockStyle.Fill;
            m_window.Controls.Add(Gui);
            m_window.Show();
            return Gui.OpenFunction(Frame.Dtm, a_id);
        }

        /// <summary>
        /// Uses its own GUI control that is never shown or stored in Gui, so Dispose does not close
        /// it.
        /// </summary>
        protected object Run(string a_id, out IFunctionArgument[] a_args)
        {
            var gui = Frame.CreateGuiControl();
            object result = gui.OpenFunction(Frame.Dtm, a_id);
            a_args = gui.FunctionArguments;
            return result;
        }

        protected string Param(string a_name) { return Frame.Dtm.GetParameter(a_name).Value; }

        /// <summary>
        /// Depth-first and lazy: each control is yielded before its descendants, in Controls order.
        /// </summary>
        protected static IEnumerable<T> Find<T>(Control a_root) where T : Control
        {
            foreach (Control c in a_root.Controls)
            {
                if (c is T) yield return (T)c;
                foreach (T t in Find<T>(c)) yield return t;
            }
        }

        /// <summary>
        /// Needs Gui from Open; only visible labels with exactly this text count.
        /// </summary>
        protected bool HasLabel(string a_text) { return Find<Label>(Gui).Any(l => l.Text == a_text && l.Visible); }

        /// <summary>Pumps the UI message loop until the condition holds or the time is up.</summary>
        protected static bool WaitFor(Func<bool> a_condition, int a_timeoutMs = 5000)
        {
            var sw = Stopwatch.StartNew();
            // A condition that already holds returns at once; the timeout is checked only after a
            // false result.
            while (!a_condition())
            {
                if (sw.ElapsedMilliseconds > a_timeoutMs) return false;
                // DoEvents lets queued messages, timers and invoked callbacks run on this thread;
                // the short sleep keeps the loop from spinning.
                Application.DoEvents();
                Thread.Sleep(5);
            }
            return true;
        }

        public void Dispose()
        {
            if (Gui != null) Gui.CloseFunction();
            if (m_window != null) m_window.Dispose();
            // The hook is static, so it is cleared to keep it from reaching the next test.
            CAppEnvironment.MessageHook = null;
        }
    }
}
