/*
 * Mutable index holder that a dialog fills in; it starts at 0.
 */
namespace CIVIL_FFCC_FENROVEL.C3DUtils
{
    public class SelectedItem
    {
        public int Index { get; set; }

        public SelectedItem()
        {
            Index = 0;
        }
    }
}
