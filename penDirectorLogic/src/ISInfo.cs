/*
 * Holds the identifying details of an interactive pen and gives it value equality. Equality
 * compares frame rate, vendor id, Bluetooth address and the version and product strings. penSerial
 * and pid are not compared.
 */
using System;

namespace penDirectorLogic {

    public struct ISInfo {
        public String penSerial;
        public String productName;
        public String reportVersion;
        public String hardwareVersion;
        public String softwareVersion;
        public String bluetoothAddress;

        public UInt16 pid;
        public UInt16 vid;

        public Byte frameRate;

        public static bool operator == (ISInfo info1, ISInfo info2) {

            if (info1.frameRate != info2.frameRate) {
                return false;
            }

            if (info1.vid != info2.vid) {
                return false;
            }

            if (info1.bluetoothAddress != info2.bluetoothAddress) {
                return false;
            }

            if (info1.softwareVersion != info2.softwareVersion) {
                return false;
            }

            if (info1.hardwareVersion != info2.hardwareVersion) {
                return false;
            }

            if (info1.reportVersion != info2.reportVersion) {
                return false;
            }

            if (info1.productName != info2.productName) {
                return false;
            }

            return true;
        }

        public static bool operator != (ISInfo info1, ISInfo info2) {
            return !(info1 == info2);
        }

        /// <summary>
        /// A constant hash puts every value in the same bucket, which stays consistent with any
        /// result of the equality operator.
        /// </summary>
        public override int GetHashCode() {
            return 0;
        }

        public override bool Equals(object obj) {
            // The cast unboxes obj, so obj must be a boxed ISInfo; any other object makes the cast
            // throw.
            return (this == (ISInfo) obj);
        }
    }
}
