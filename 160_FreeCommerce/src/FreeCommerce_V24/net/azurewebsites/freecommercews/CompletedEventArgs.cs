namespace FreeCommerce_V24.net.azurewebsites.freecommercews
{
    // The event arguments the delegates of Reference.cs name; the proxy class that raised them is not in
    // this code, and nothing reads their results.
    public class CreaCuentaCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        public CreaCuentaCompletedEventArgs(System.Exception error, bool cancelled, object userState) : base(error, cancelled, userState) { }
    }

    public class HelloWorldCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        public HelloWorldCompletedEventArgs(System.Exception error, bool cancelled, object userState) : base(error, cancelled, userState) { }
    }

    public class sumTransCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        public sumTransCompletedEventArgs(System.Exception error, bool cancelled, object userState) : base(error, cancelled, userState) { }
    }

    public class retTransCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        public retTransCompletedEventArgs(System.Exception error, bool cancelled, object userState) : base(error, cancelled, userState) { }
    }

    public class cantTransCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        public cantTransCompletedEventArgs(System.Exception error, bool cancelled, object userState) : base(error, cancelled, userState) { }
    }
}
