using System;
using System.IO;
using Evmetix.Live.PenAccess.Common;
using Evmetix.Live.PenAccess.EmulationApi;

namespace PenEmulatorExample
{
    /// <summary>
    /// The EmulationApi's example, and the way a user docks a pen: creates an emulated pen of a given
    /// type, loads a strokes file into it and docks it; on Enter it undocks and removes the pen.
    /// </summary>
    internal static class Program
    {
        private static int Main(string[] args)
        {
            if (args.Length == 2 && args[0] == "--remove")
                return Remove(args[1]);
            PenType type;
            if (args.Length < 2 || !char.IsLetter(args[0][0]) || !Enum.TryParse(args[0], true, out type) || !File.Exists(args[1]))
                return Usage();
            bool bluetooth = Array.IndexOf(args, "bluetooth") > 0;
            bool keep = Array.IndexOf(args, "--keep") > 0;

            using (var manager = new PenEmulatorManager())
            {
                // The pens already in the store reserve their ids, so the new pen gets a free one.
                IPenEmulation[] existing = manager.GetPens();
                IPenEmulation pen = manager.CreatePen(type, bluetooth ? PenEmulatorPenConnectionType.Bluetooth : PenEmulatorPenConnectionType.Usb);
                // The emulator makes only the pen types it has a product id for: any other type comes back
                // from the store as another one, and is refused.
                if (Array.Find(manager.GetPens(), p => p.GetId() == pen.GetId()).GetPenType() != type)
                {
                    manager.RemovePen(pen);
                    return Usage();
                }
                pen.SetStrokes(new[] { new PenData(PenDataType.STF, Path.GetFullPath(args[1])) });
                pen.SimulateConnect();
                Console.WriteLine("Pen {0} ({1}) docked via {2} with the strokes of {3} ({4} pens in the store before).",
                    pen.GetId(), pen.GetPenType(), bluetooth ? "Bluetooth" : "USB", args[1], existing.Length);
                if (keep)
                {
                    Console.WriteLine("Left docked; remove it with: PenEmulatorExample --remove " + pen.GetId());
                    return 0;
                }
                Console.WriteLine("Press Enter to undock and remove it.");
                Console.ReadLine();
                manager.RemovePen(pen);
                Console.WriteLine("Pen {0} undocked and removed.", pen.GetId());
            }
            return 0;
        }

        private static int Usage()
        {
            Console.Error.WriteLine("usage: PenEmulatorExample <PenType> <strokes.stf file> [usb|bluetooth] [--keep]");
            Console.Error.WriteLine("       PenEmulatorExample --remove <pen id>");
            Console.Error.WriteLine("PenType: one the emulator makes, e.g. UltimateLargeMem; --keep leaves the pen docked and exits.");
            return 2;
        }

        private static int Remove(string id)
        {
            using (var manager = new PenEmulatorManager())
            {
                foreach (IPenEmulation pen in manager.GetPens())
                {
                    if (pen.GetId() != id)
                        continue;
                    manager.RemovePen(pen);
                    Console.WriteLine("Pen {0} undocked and removed.", id);
                    return 0;
                }
            }
            Console.Error.WriteLine("No emulated pen " + id);
            return 1;
        }
    }
}
