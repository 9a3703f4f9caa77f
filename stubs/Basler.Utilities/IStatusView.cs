// Stands in for IStatusView of the maker's Basler.Utilities library: a view that shows the progress of
// work running behind it (WaitView is one).
namespace Basler.Utilities
{
    public interface IStatusView
    {
        void SetProgressValue(int value);
    }
}
