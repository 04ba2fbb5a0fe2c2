namespace Telerik.Windows.Data
{
    /// <summary>A listener that WeakEvent calls back through a weak reference.</summary>
    internal interface IWeakEventListener<TArgs>
    {
        void ReceiveWeakEvent(object sender, TArgs args);
    }
}
