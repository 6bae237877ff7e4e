/*
 * Pairs a pen with the upgrader working on it and an upgrade progress value that callers read and
 * set freely, with no range check.
 */
using Evmetix.Live.PenAccess.Client;

namespace penDirectorLogic
{
  public class UpgradeInfoHolder
  {
    public UpgradeInfoHolder(IPen pen, IPenUpgrader upgrader)
    {
      this._pen = pen;
      this._upgrader = upgrader;
    }
    
    public IPenUpgrader Upgrader
    {
      get { return _upgrader; }
      set { _upgrader = value; }
    }

    public IPen Pen
    {
      get { return _pen; }
      set { _pen = value; }
    }

    public int Progress
    {
      get { return _Progress; }
      set { _Progress = value; }
    }

    private IPenUpgrader _upgrader;
    private IPen _pen;
    private int _Progress;
  }
}
