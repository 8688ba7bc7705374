namespace CynoDor.Gis.MapInfo64.Contracts
{
    /// <summary>
    /// Mit dem Befehl Tool bestimmen Sie das Standardverhalten des Mauszeigers für ein von Ihnen festgelegtes Ereignis. 
    /// Der Befehl Set Mouse Handler besitzt jedoch die höhere Priorität und pausiert die Wirkung des Befehls Tool solange, bis der Befehl End Tool die Standardereignisse wieder aktiviert.
    /// @sa https://wiki.mapbasic.com/index.php?title=Set_Mouse_Handler
    /// </summary>
    public enum MapInfoCursor
    {
        /// <summary>
        /// Declaration order is not numeric order. Enum.GetValues returns members sorted by value,
        /// starting with Arrow at 0.
        /// </summary>
        Adornment = 166, /// < follows holding down Alt and Shift key                                                  
        Adornment_Move = 167, /// < follows holding down Alt, Shift and the left mouse-button                                
        /// <summary>
        /// Arrow is 0 and therefore default(MapInfoCursor).
        /// </summary>
        Arrow = 0, /// < The cursor is used when the mouse pointer is an arrow.                                                   
        Begin_DragAndDrop = 142, /// < follows holding down right mouse-button inside an active layer node                    
        Change_Width = 133, /// < If the left mouse-button is pressed and moved left or rigth with the magic wand active.   
        Crosshair = 138, /// < If the magic wand is active and above an map window.                                         
        Doing_DragAndDrop = 143, /// < follows holding down the right mouse-button after the right mouse-button is pressed.   
        Drag_Layer = 140, /// < Moving the layer in the Layer-Control                                                        
        Drag_Layers = 141, /// < active if more than one layer is selected.                                                   
        Drag_Object = 131, /// < The cursor is used when the mouse pointer is  the ShowMover tool in a map window.           
        DragAndDrop_Copy = 144, /// < follows holding down right mouse-button inside an active layer node plus the Ctrl-key.      
        DragAndDrop_Link = 145, /// < follows holding down right mouse-button inside an active layer node plush the Ctrl- and the Strg-key.
        DragAndDrop_Move = 146, /// < follows holding down right mouse-button inside an active layer node.                         
        DragAndDrop_None = 147, /// < follows holding down right mouse-button inside an active layer node.                        
        Finger_Left = 128, /// < The cursor is used when the mouse pointer is the LayerInfo tool in a map window .           
        Finger_up = 134, /// < The cursor is used when the mouse pointer is the ShowValues tool in a table browser.        
        Grabber = 132, /// < following only in .Net mode available                                                         
        Help = 137, /// < The cursor is used when the mouse pointer is a Help tool and you point it to a map window.    
        /// <summary>
        /// Only 0 to 4 lie below 128, and 5 to 127 are unused. Casting an arbitrary int can yield
        /// an undefined member, so Enum.IsDefined is needed to check.
        /// </summary>
        I_Beam = 1, /// < The cursor is used when magic wand is above a text or if MapInfo is waiting for a clicking on a map window.
        /// <summary>
        /// Has no member of the same base name. Its value 195 is 60 above I_Beam_Layer at 135.
        /// </summary>
        I_Beam_Cross__1_bpp = 195, /// < The cursor is used when MapInfo is waiting for a clicking on a map window.                      
        I_Beam_Layer = 135, /// < The cursor is used when the mouse pointer is the SetLoc tool in a map window.                    
        Layer = 2, /// < following only in .Net mode available                                                           
        LRG_Crosshair = 164,
        /// <summary>
        /// The MAPCAD block uses 300 to 313 with 305, 307 and 312 unused. None of these has a
        /// __1_bpp counterpart.
        /// </summary>
        MAPCAD_ARROW_LARGE = 304,
        MAPCAD_CIRCLE_LARGE = 303,
        MAPCAD_CIRCLE_SMALL = 302,
        MAPCAD_CIRCLE_SMALL_CROSS = 309,
        MAPCAD_CIRCLE_SMALL_POINT = 308,
        MAPCAD_CROSSHAIR_LARGE = 301,
        MAPCAD_CROSSHAIR_MED_EXT = 310,
        MAPCAD_CROSSHAIR_SMALL = 306,
        MAPCAD_CROSSHAIR_SMALL_BOLD = 300,
        MAPCAD_MAGNIFY = 311,
        MAPCAD_PINPOINT = 313,
        Mouse_Scroll_CTR = 156, /// < The cursor is used when the mouse pointer is the SetCenter tool in a map window.           
        Mouse_Scroll_E = 150, /// < follows clicking onto the right border of a map window.                                   
        Mouse_Scroll_N = 148, /// < follows clicking onto the upper border of a map window.                                   
        Mouse_Scroll_NE = 149, /// < follows clicking onto the upper right border of a map window.                               
        Mouse_Scroll_NW = 155, /// < follows clicking onto the upper left border of a map window.                                
        Mouse_Scroll_S = 152, /// < follows clicking onto the lower border of a map window.                                   
        Mouse_Scroll_SE = 151, /// < follows clicking onto the lower right border of a map window.                              
        Mouse_Scroll_SW = 153, /// < follows clicking onto the lower left border of a map window.                               
        Mouse_Scroll_W = 154, /// < follows clicking onto the left border of a map window.                                    
        Move = 161, /// < The magic wand is active and above a movable layout-window.
        /// <summary>
        /// Spelled no_Drop here but No_Drop__1_bpp below. Pairing names as strings needs a
        /// case-insensitive compare, as for Zoom_in and Zoom_In__1_bpp.
        /// </summary>
        no_Drop = 139, /// < follows pressing the right mouse-button above an unsupported Drop target.
        Plus = 3, /// < The cursor is used when the mouse pointer is a Zoom in or Zoom Out tool in a map window.
        Size_NESW = 157, /// < follow holding down left mouse-button on the lower left or upper right corner of a window.
        Size_NS = 158, /// < follow holding down left mouse-button on the lower or upper border of a window.
        Size_NWSE = 159, /// < follow holding down left mouse-button on the lower right or upper left corner of a window.
        Size_WE = 160, /// < follow holding down left mouse-button on the left or right border of a window.
        Tiny_Crosshair = 165,
        Wait = 4, /// < The cursor is used when MapInfo is busy.
        Zoom_in = 129, /// < The cursor is used when the mouse pointer is the Zoom in tool in a map window.
        Zoom_out = 130, /// < The cursor is used when the mouse pointer is the Zoom out tool in a map window.
        /// <summary>
        /// Most __1_bpp members sit 60 above the member of the same base name. Examples: Act_Hand
        /// 162 and 222, Crosshair 138 and 198, Adornment 166 and 226.
        /// </summary>
        Act_Hand = 162,
        Act_Hand2 = 163,
        Act_Hand__1_bpp = 222,
        Act_Hand2__1_bpp = 223,
        Adornment__1_bpp = 226,
        Adornment_Move__1_bpp = 227,
        Begin_DragAndDrop__1_bpp = 202,
        Change_Width__1_bpp = 193,
        Crosshair__1_bpp = 198,
        Doing_DragAndDrop__1_bpp = 203,
        Drag_Layer__1_bpp = 200,
        Drag_Layers__1_bpp = 201,
        Drag_Object__1_bpp = 191,
        DragAndDrop_Copy__1_bpp = 204,
        DragAndDrop_Link__1_bpp = 205,
        DragAndDrop_Move__1_bpp = 206,
        DragAndDrop_None__1_bpp = 207,
        Finger_Left__1_bpp = 188,
        Finger_up__1_bpp = 194,
        Grabber__1_bpp = 192,
        Help__1_bpp = 197,
        LRG_Crosshair__1_bpp = 224,
        Mouse_Scroll_CTR__1_bpp = 216,
        Mouse_Scroll_E__1_bpp = 210,
        Mouse_Scroll_N__1_bpp = 208,
        Mouse_Scroll_NE__1_bpp = 209,
        Mouse_Scroll_NW__1_bpp = 215,
        Mouse_Scroll_S__1_bpp = 212,
        Mouse_Scroll_SE__1_bpp = 211,
        Mouse_Scroll_SW__1_bpp = 213,
        Mouse_Scroll_W__1_bpp = 214,
        Move__1_bpp = 221,
        No_Drop__1_bpp = 199,
        Size_NESW__1_bpp = 217,
        Size_NS__1_bpp = 218,
        Size_NWSE__1_bpp = 219,
        Size_WE__1_bpp = 220,
        Tiny_Crosshair__1_bpp = 225,
        Zoom_In__1_bpp = 189,
        Zoom_Out__1_bpp = 190
    }

    /// <summary>
    /// Values run from 30 to 36 with no zero member, so default(MapInfoDrawMode) is not a defined
    /// member.
    /// </summary>
    public enum MapInfoDrawMode
    {
        Circle = 30,
        Ellipse = 31,
        Rectangle = 32,
        Line = 33,
        Point = 34,
        Polygon = 35,
        Polyline = 36
    }
}
