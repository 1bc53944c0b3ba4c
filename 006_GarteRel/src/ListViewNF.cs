/*
 * List view that paints through an off-screen buffer and receives notify messages so it can drop
 * background-erase messages, reducing flicker while rows change.
 */
using System.Windows.Forms;


//-----------------------------------//
internal class ListViewNF : ListView
{
    // no paint-flicker listview
    public ListViewNF()
    {
        this.SetStyle((ControlStyles.OptimizedDoubleBuffer
                        | ControlStyles.AllPaintingInWmPaint), true);
        this.SetStyle(ControlStyles.EnableNotifyMessage, true);
    }
    // eats WM_ERASEBKGND to prevent Flickering 
    protected override void OnNotifyMessage(Message m)
    {
        if (m.Msg != 0x14)
        {
            base.OnNotifyMessage(m);
        }
    }
}
