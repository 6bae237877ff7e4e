/*
 * Upgrade list entries that carry a caption: one entry stands for everything, and each other entry
 * wraps a pen and is captioned with the pen's id.
 */
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.InkConverter;

namespace penDirectorLogic {
    public class UpgradableItem {
        private string _Text;

        public string Text {
            get { return _Text; }
            set { _Text = value; }
        }

        public override string ToString() {
            // Lists that show items through ToString display the caption.
            return Text;
        }
    }

    public class UpgradeAllItem : UpgradableItem {
        public UpgradeAllItem(string caption) {
            Text = caption;
        }
    }

    public class PAFUpgradableItem : UpgradableItem {
        private IPen _pen;
        public PAFUpgradableItem(IPen pen) {
            _pen = pen;
            Text = pen.GetId();
        }

        public IPen Pen {
            get { return _pen; }
        }
    }
}
