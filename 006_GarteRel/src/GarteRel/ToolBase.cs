using System;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace GarteRel
{
  /// <summary>
  /// Constants of the tool, window placement helpers and small application helpers.
  /// </summary>
  internal static class ToolBase
  {
    // Necessary values for the VALRETIATool implementation, based on the required Solid Edge version
    internal const int MY_SE_VERSION = 110;
    internal const int MY_TOOL_INDEX = 6;
    internal const string MY_SHORT_NAME = "CamMod";
    internal const string MY_NAME = "CAM Modeler";
    internal const string MY_DESC = "Creates a CAM model of the part with the dimensions set to their limits";
    internal const string MY_TOOL_UID = "{13F794A6-501C-4FA3-9BEF-7D298C5920EA}";
    internal const string MY_TOOL_DEFAULT_LANGUAGE = "en-US";

    // Part environment (lower case, as the host compares it)
    internal const string ENV_PART = "{26618396-09d6-11d1-ba07-080036230602}";

    // Fallback position whenever a stored position is rejected as 0,0
    internal const int FORM_DEF_X = 10;
    internal const int FORM_DEF_Y = 120;

    // Offset between the requested and the applied position of a docked form
    private static int TopDelta;
    private static int LeftDelta;

    [DllImport("user32.dll", SetLastError = true)]
    private static extern IntPtr SetParent(IntPtr hWndChild, IntPtr hWndNewParent);

    [DllImport("user32.dll")]
    private static extern int GetWindowRect(IntPtr hwnd, ref RECT lpRect);

    [StructLayout(LayoutKind.Sequential)]
    private struct RECT
    {
      public int Left, Top, Right, Bottom;
    }

    /// <summary>
    /// Releases a COM object; objects that are no COM objects are left alone.
    /// </summary>
    internal static void ReleaseCOM(object ComObject)
    {
      if (ComObject != null && Marshal.IsComObject(ComObject))
        Marshal.ReleaseComObject(ComObject);
    }

    /// <summary>
    /// Change true takes the current form position as the new stored one; false restores the stored one.
    /// Floating forms get no parent and use screen coordinates, docked forms get the Solid Edge window as
    /// parent and use coordinates relative to it.
    /// </summary>
    internal static void SetFormMode(Form ThisForm, SolidEdgeFramework_VALRETIA.Application SEAppl, bool Change, bool FrmFloating, ref int FrmLeft, ref int FrmTop)
    {
      if (FrmFloating)
      {
        if (Change)
        {
          FrmLeft = ThisForm.Left;
          FrmTop = ThisForm.Top;
        }
        ChangeParent(ThisForm, IntPtr.Zero);

        // check, if the old screen coordinate is still in a visible area
        GetFormScreenPosition(ref FrmLeft, ref FrmTop);
        if (FrmLeft == 0 && FrmTop == 0)
        {
          FrmLeft = FORM_DEF_X;
          FrmTop = FORM_DEF_Y;
        }
        ThisForm.Top = FrmTop;
        ThisForm.Left = FrmLeft;
      }
      else if (SEAppl != null)
      {
        if (Change)
        {
          FrmLeft = ThisForm.Left;
          FrmTop = ThisForm.Top;
        }
        // the Solid Edge window will be the owner of the form
        ChangeParent(ThisForm, new IntPtr(SEAppl.hWnd));

        if (!Change)
        {
          GetFormAppPosition(SEAppl, ref FrmLeft, ref FrmTop);
          if (FrmLeft == 0 && FrmTop == 0)
          {
            FrmLeft = FORM_DEF_X;
            FrmTop = FORM_DEF_Y;
          }
        }
        ThisForm.Top = FrmTop;
        ThisForm.Left = FrmLeft;

        TopDelta = FrmTop - ThisForm.Top;
        LeftDelta = FrmLeft - ThisForm.Left;

        if (Change)
        {
          // the form may not be visible any more: reposition it at the origin position
          int newLeft = FrmLeft + LeftDelta;
          int newTop = FrmTop + TopDelta;
          GetFormAppPosition(SEAppl, ref newLeft, ref newTop);
          if (newLeft == 0 && newTop == 0)
          {
            newLeft = FORM_DEF_X;
            newTop = FORM_DEF_Y;
          }
          ThisForm.Top = newTop;
          ThisForm.Left = newLeft;
          FrmLeft = ThisForm.Left;
          FrmTop = ThisForm.Top;
        }
      }
    }

    /// <summary>
    /// The location to store: screen coordinates when floating, else relative to Solid Edge.
    /// </summary>
    internal static void GetCurrentLocation(Form ThisForm, bool FrmFloating, ref int FrmLeft, ref int FrmTop)
    {
      if (FrmFloating)
      {
        FrmTop = ThisForm.Top;
        FrmLeft = ThisForm.Left;
      }
      else
      {
        FrmTop = ThisForm.Top + TopDelta;
        FrmLeft = ThisForm.Left + LeftDelta;
      }
    }

    /// <summary>
    /// The Languages folder beside the add-in: a start folder named "tools" takes it from its parent.
    /// </summary>
    internal static string GetLanguageSource(string Startpath)
    {
      DirectoryInfo AppPath = new DirectoryInfo(Startpath);
      string CurDir = AppPath.Name.ToLower() == "tools" ? AppPath.Parent.FullName : AppPath.FullName;
      return CurDir + "\\Languages";
    }

    // Without Win32 windows (no user32) there is no parent to change.
    private static void ChangeParent(Form ThisForm, IntPtr NewParent)
    {
      try
      {
        SetParent(ThisForm.Handle, NewParent);
      }
      catch (DllNotFoundException) { }
      catch (EntryPointNotFoundException) { }
    }

    private static Rectangle GetWindowRectangle(IntPtr WinHandle)
    {
      RECT WinRect = new RECT();
      try
      {
        if (GetWindowRect(WinHandle, ref WinRect) == 0)
          return Rectangle.Empty;
      }
      catch (DllNotFoundException) { return Rectangle.Empty; }
      catch (EntryPointNotFoundException) { return Rectangle.Empty; }
      return new Rectangle(WinRect.Left, WinRect.Top, WinRect.Right - WinRect.Left, WinRect.Bottom - WinRect.Top);
    }

    private static void GetFormScreenPosition(ref int xPos, ref int yPos)
    {
      Point FormStartPoint = new Point(xPos, yPos);
      bool FormOnScreen = false;
      foreach (Screen scr in Screen.AllScreens)
      {
        if (scr.Bounds.Contains(FormStartPoint))
          FormOnScreen = true;
      }
      if (!FormOnScreen)
      {
        xPos = 0;
        yPos = 0;
      }
    }

    private static void GetFormAppPosition(SolidEdgeFramework_VALRETIA.Application oApp, ref int xPos, ref int yPos)
    {
      Rectangle SEWinRect = GetWindowRectangle(new IntPtr(oApp.hWnd));
      Point FormStartPoint = new Point(xPos + 4 + SEWinRect.Left, yPos + 65 + SEWinRect.Top);

      if (SEWinRect.Width == 0 && SEWinRect.Height == 0)
      {
        xPos = 0;
        yPos = 0;
      }
      else
      {
        if (SEWinRect.Width > FORM_DEF_X) SEWinRect.Width -= FORM_DEF_X;
        if (SEWinRect.Height > FORM_DEF_X) SEWinRect.Height -= FORM_DEF_X;
        if (!SEWinRect.Contains(FormStartPoint))
        {
          xPos = 0;
          yPos = 0;
        }
      }
    }
  }
}
