// Stand-in for the eDrawings viewer host control (eDrawingHostControl.eDrawingControl): a plain
// UserControl that carries the viewer object the helper drives.
using System.Windows.Forms;

namespace eDrawingHostControl
{
    public class eDrawingControl : UserControl
    {
        public uint EnableFeatures { get; set; }
        public EModelView.EModelViewControl eDrawingControlWrapper { get; private set; }

        public eDrawingControl() {
            eDrawingControlWrapper = new EModelView.EModelViewControl(this);
        }
    }
}
