// Stand-in for the PowerBuilder .NET runtime: runtime errors (PBThrowable, PBRuntimeError and the
// exception PBRuntimeErrorE that carries one).
using System;

namespace Sybase.PowerBuilder
{
    public enum RuntimeErrorCode
    {
        RT_R0001 = 1, RT_R0002 = 2, RT_R0003 = 3,
        DivideByZero = 10, DivideByZeroError = 10, DivideByZeroException = 10, ExceptionDivideByZero = 10,
        NullObjectReference = 11, NullObjectReferenceError = 11, InvalidNullObjectReference = 11,
        NullObjectException = 11, ExceptionNullObjectReference = 11, InvalidUseOfNull = 11,
        ArrayBounds = 12, ArrayBoundsError = 12, OutOfBounds = 12, IndexOutOfRange = 12,
        OutOfRangeException = 12, ExceptionSubscriptOutOfRange = 12,
        DllLoadError = 13, ExternalDLLNotFound = 13,
        EntryPointNotFoundError = 14, ExternalFunctionNotFound = 14,
    }

    /// <summary>PowerScript Throwable: the text and the place of an error.</summary>
    public class PBThrowable : PBNonVisualObject
    {
        public PBString Text = new PBString("");
        public PBString ObjectName = new PBString("");
        public PBString RoutineName = new PBString("");
        public PBLong Line = new PBLong(0);
        public virtual PBString GetMessage() { return Text; }
        public virtual void SetMessage(PBString text) { Text = text; }
    }

    public class PBException : PBThrowable { }

    /// <summary>PowerScript RuntimeError.</summary>
    public class PBRuntimeError : PBThrowable
    {
        public PBInt Number = new PBInt(0);

        static string TextOf(RuntimeErrorCode code)
        {
            switch (code)
            {
                case RuntimeErrorCode.DivideByZero: return "Divide by zero";
                case RuntimeErrorCode.NullObjectReference: return "Null object reference";
                case RuntimeErrorCode.ArrayBounds: return "Array boundary exceeded";
                case RuntimeErrorCode.DllLoadError: return "Error opening DLL library for external function";
                case RuntimeErrorCode.EntryPointNotFoundError: return "Error calling external function";
                default: return "Runtime error " + (int)code;
            }
        }

        /// <summary>Throws the runtime error that belongs to the code as a PBRuntimeErrorE.</summary>
        public static void Throw(RuntimeErrorCode code, params object[] args)
        {
            var e = new PBRuntimeError();
            // Number takes the enum value, so a divide by zero reports 10, a null object reference
            // 11 and an array bound error 12, where PowerScript numbers these runtime errors 1, 2
            // and 3.
            e.Number = new PBInt((short)code);
            e.Text = new PBString(TextOf(code) + (args != null && args.Length > 0 ? ": " + string.Join(", ", args) : ""));
            throw new PBRuntimeErrorE(e);
        }

        public static void Throw(RuntimeErrorCode code)
        {
            var e = new PBRuntimeError();
            e.Number = new PBInt((short)code);
            e.Text = new PBString(TextOf(code));
            throw new PBRuntimeErrorE(e);
        }
    }

    public class PBThrowableE : Exception
    {
        public PBThrowable T;
        public PBThrowable E { get { return T; } }
        public PBThrowableE(PBThrowable t) : base(t == null ? "" : (string)t.Text) { T = t; }
    }

    /// <summary>The .NET exception that carries a PowerScript RuntimeError (member E).</summary>
    public class PBRuntimeErrorE : PBThrowableE
    {
        public new PBRuntimeError E { get { return (PBRuntimeError)T; } }
        public PBRuntimeErrorE(PBRuntimeError e) : base(e) { }
    }

    public class PBExceptionE : PBThrowableE
    {
        public new PBException E { get { return (PBException)T; } }
        public PBExceptionE(PBException e) : base(e) { }
    }
}
