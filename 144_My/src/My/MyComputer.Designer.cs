namespace My
{
    using System.ComponentModel;
    using global::System.Diagnostics;

    [EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    [global::System.CodeDom.Compiler.GeneratedCode("MyTemplate", "14.0.0.0")]
    internal class MyComputer : global::Microsoft.VisualBasic.Devices.Computer
    {
        [EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
        [DebuggerHidden]
        public MyComputer()
            : base()
        {
        }
    }
}
