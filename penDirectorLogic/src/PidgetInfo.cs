/*
 * Describes rectangular regions and finds the one holding a pen coordinate. PidgetInfo scales its
 * bounds from the given top, left, width and height. Template keeps a list of them and returns the
 * first one whose bounds contain a point.
 */
using System;
using System.Collections.Generic;

namespace penDirectorLogic {
  internal struct PidgetInfo {
    private Int16 pidgetId;
    private PageAddress address;
    private int top, left, right, bottom;

    public PidgetInfo(Int16 pidgetId, int top, int left, int width, int height) {
      this.pidgetId = pidgetId;
      
      // Example: top 40, left 50, width 10, height 20 give left 144, top 64, right 480, bottom
      // 480.
      this.left = (left - 32) * 8;
      this.top = (top - 32) * 8;
      this.right = (left + width) * 8;
      this.bottom = (top + height) * 8;

      this.address = null;
    }

    public PidgetInfo(String pageAddresss, Int16 pidgetId, int top, int left, int width, int height) {
      this.pidgetId = pidgetId;
      
      this.left = (left - 32) * 8;
      this.top = (top - 32) * 8;
      this.right = (left + width) * 8;
      this.bottom = (top + height) * 8;

      this.address = new PageAddress(pageAddresss);
    }

    public Int16 Id {
      get {
        return this.pidgetId;
      }
    }

    public PageAddress Address {
      get {
        return this.address;
      }
      set {
        this.address = value;
      }
    }

    public bool IsTemplatePidget() {
      // Only the constructor without a page address leaves it null, unless Address is set later.
      return this.address == null;
    }

    public bool IsCoordInsidePidget(int x, int y) {
      // The bounds are exclusive, so a point on any edge counts as outside.
      if ((x > left) && (x < right) && (y > top) && (y < bottom)) {
        return true;
      }
      else {
        return false;
      }
    }
  
  }

  internal class Template {
    private int _templateId;
    private List<PidgetInfo> _pidgets;

    public Template(int id) {
      _pidgets = new List<PidgetInfo>();

      _templateId = id;
    }

    public void AddPidget(PidgetInfo pidget) {
      _pidgets.Add(pidget);
    }

    public PidgetInfo? GetPidget(int x, int y) {
      PidgetInfo? pidgetInfo = null;

      // Pidgets are tried in the order they were added, so overlapping ones resolve to the
      // earliest. The result is null when none contains the point.
      foreach (PidgetInfo pidget in _pidgets) {
        if (pidget.IsCoordInsidePidget(x, y)) {

          return pidget;
        }
      }

      return pidgetInfo;
    }
  }
}
