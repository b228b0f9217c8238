/*
 * Turns framework errors and warnings into single trace lines: every Log overload passes its parts
 * to Write, which builds the text from the current source, the code's enum name, an optional text
 * and an optional exception, and sends it to System.Diagnostics.Trace as an error or a warning.
 * The source is one static field shared by all callers, so a Set from any component changes the
 * heading of every later line.
 */
using System;
using System.Diagnostics;

namespace Autodesk.REX.Framework
{
    public static class REXErrors
    {
        public enum ErrorCode
        {
            /// <summary>
            /// Codes start at 1 and the rest count up from there, so eENGINE_LOAD_ENGINE is 2.
            /// </summary>
            eENGINE_BAD_ENV = 1,
            eENGINE_LOAD_ENGINE,
            eENGINE_LOAD_PRODUCT,
            ePREFS_LOAD_UNITS,
            eXML_PARSER_FATAL,
            eSERVICE_START_FAIL,
            eSERVICE_STOP_FAIL,
        }
    }

    public static class REXWarnings
    {
        public enum WarningCode
        {
            eENGINE_PRODUCT_NOINFO = 1,
        }
    }

    /// <summary>
    /// Writes the framework's errors and warnings to the trace listeners, each line headed by the
    /// source named last through Set.
    /// </summary>
    public static class REXLogger
    {
        /// <summary>
        /// Starts empty, so lines written before any Set begin with "[] ".
        /// </summary>
        private static string source = "";

        public static void Set(string Source)
        {
            // A null source is kept as "", so the heading is then "[] ".
            source = Source ?? "";
        }

        public static void Log(REXErrors.ErrorCode Code)
        {
            Write(true, Code.ToString(), null, null);
        }

        public static void Log(REXErrors.ErrorCode Code, string Text)
        {
            Write(true, Code.ToString(), Text, null);
        }

        public static void Log(REXErrors.ErrorCode Code, Exception Ex)
        {
            Write(true, Code.ToString(), null, Ex);
        }

        public static void Log(REXErrors.ErrorCode Code, string Text, Exception Ex)
        {
            Write(true, Code.ToString(), Text, Ex);
        }

        public static void Log(REXWarnings.WarningCode Code, string Text)
        {
            Write(false, Code.ToString(), Text, null);
        }

        /// <summary>
        /// Has no code but still goes out as an error.
        /// </summary>
        public static void Log(string Text, Exception Ex)
        {
            Write(true, null, Text, Ex);
        }

        private static void Write(bool Error, string Code, string Text, Exception Ex)
        {
            // Example: with source "Engine", code eENGINE_LOAD_PRODUCT and text "x", the line is
            // "[Engine] eENGINE_LOAD_PRODUCT: x". Without a code the colon is dropped, giving
            // "[Engine] x", and an exception adds " (TypeName: message)".
            string line = "[" + source + "] " + (Code ?? "") +
                          (Text != null ? (Code != null ? ": " : "") + Text : "") +
                          (Ex != null ? " (" + Ex.GetType().Name + ": " + Ex.Message + ")" : "");
            if (Error)
                Trace.TraceError(line);
            else
                Trace.TraceWarning(line);
        }
    }
}
