/*
 * Stores the window and list settings of the form as simple get/set properties in the "CamMod"
 * category: floating mode, position, size, unit display, decimal counts and column widths. The
 * field initialisers set the defaults, such as a 650 by 600 window at 0,0 that starts floating.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace GarteRel
{
  class UserFormOptions
  {
    [Category("CamMod")]
    [DisplayName("FormFloating")]
    public bool FormFloating
    {
      get
      {
        return formFloating;
      }
      set
      {
        formFloating = value;
      }
    }

    private bool formFloating = true;
   
    private int top = 0;
    [Category("CamMod")]
    [DisplayName("Top")]
    public int Top
    {
      get
      {
        return top;
      }
      set
      {
        top = value;
      }
    }
    
    private int left = 0;
    [Category("CamMod")]
    [DisplayName("Left")]
    public int Left
    {
      get
      {
        return left;
      }
      set
      {
        left = value;
      }
    }

    private int width = 650;
    
    [Category("CamMod")]
    [DisplayName("Width")]
    public int Width
    {
      get
      {
        return width;
      }
      set
      {
        width = value;
      }
    }

    private int height = 600;
    [Category("CamMod")]
    [DisplayName("Height")]
    public int Height
    {
      get
      {
        return height;
      }
      set
      {
        height = value;
      }
    }

    private bool showUnits = false;
    [Category("CamMod")]
    [DisplayName("ShowUnits")]
    public bool ShowUnits
    {
      get
      {
        return showUnits;
      }
      set
      {
        showUnits = value;
      }
    }

    /// <summary>
    /// Length and tolerance decimal counts both default to 2, apart from the 4 rounding decimals in
    /// UserModelOptions.
    /// </summary>
    private int lengthDecimals = 2;
    [Category("CamMod")]
    [DisplayName("LengthDecimalCount")]
    public int LengthDecimalCount
    {
      get
      {
        return lengthDecimals;
      }
      set
      {
        lengthDecimals = value;
      }
    }

    private int toleranceDecimals = 2;
    [Category("CamMod")]
    [DisplayName("ToleranceDecimalCount")]
    public int ToleranceDecimalCount
    {
      get
      {
        return toleranceDecimals;
      }
      set
      {
        toleranceDecimals = value;
      }
    }

    private bool showAllDimensions = true;
    [Category("CamMod")]
    [DisplayName("ShowAllDimensions")]
    public bool ShowAllDimensions
    {
      get
      {
        return showAllDimensions;
      }
      set
      {
        showAllDimensions = value;
      }
    }
    /// <summary>
    /// Eight default widths, one per list column. The getter returns this live list, so changes a
    /// caller makes to it change the stored settings, and the setter replaces the whole list.
    /// </summary>
    private List<int> listColumnWidth = new List<int>() {50, 70, 104, 57, 91, 91, 91, 91};
    [Category("CamMod")]
    [DisplayName("ListColumnWidth")]
    public List<int> ListColumnWidth
    {
      get
      {
        return listColumnWidth;
      }
      set
      {
        listColumnWidth = value;
      }
    }
  }
}
