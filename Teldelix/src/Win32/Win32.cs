/*
 * Declares managed counterparts of the Win32 custom-draw types: the draw-stage and return-flag
 * enums, the item-state bits and the structures a custom-draw notification carries. The structs
 * nest in native order: NMLVCUSTOMDRAW begins with NMCUSTOMDRAW, which begins with NMHDR. Each
 * inner struct therefore sits at the start of the outer one.
 */
namespace Teldelix.Win32
{
    using System;

    #region RECT structure
    public struct RECT
    {
        public int left;
        public int top;
        public int right;
        public int bottom;
    }
    #endregion


    #region CDDS 列挙型
    public enum CDDS {
        PREPAINT        = 0x00000001,
        POSTPAINT       = 0x00000002,
        PREERASE        = 0x00000003,
        POSTERASE       = 0x00000004,
        ITEM            = 0x00010000,
        /// <summary>
        /// Item stages combine the ITEM bit with a global stage, so ITEMPREPAINT is 0x00010001.
        /// </summary>
        ITEMPREPAINT    = (ITEM | PREPAINT),
        ITEMPOSTPAINT   = (ITEM | POSTPAINT),
        ITEMPREERASE    = (ITEM | PREERASE),
        ITEMPOSTERASE   = (ITEM | POSTERASE),
        SUBITEM         = 0x00020000,
    }
    #endregion

    #region CDRF 列挙型
    public enum CDRF {
        DODEFAULT        = 0x00000000,
        NEWFONT          = 0x00000002,
        SKIPDEFAULT      = 0x00000004,
        NOTIFYPOSTPAINT  = 0x00000010,
        NOTIFYITEMDRAW   = 0x00000020,
        NOTIFYSUBITEMDRAW = NOTIFYITEMDRAW, // flags are the same, we can distinguish by context
        NOTIFYPOSTERASE  = 0x00000040,
    }
    #endregion

    #region CDIS 列挙型
    public enum CDIS {
	SELECTED = 0x0001,
	FOCUS    = 0x0010,
    }
    #endregion


    #region NMHDR 構造体 の定義
    /// <summary>
    /// The header that opens every WM_NOTIFY payload.
    /// </summary>
    public struct NMHDR
    {
        public IntPtr hwndFrom;
        public IntPtr idFrom;
        public uint code;
    }
    #endregion

    #region NMCUSTOMDRAW 構造体 の定義
    public struct NMCUSTOMDRAW
    {
        public NMHDR hdr;
        /// <summary>
        /// dwDrawStage holds a CDDS value telling which drawing stage the notification is for.
        /// </summary>
        public IntPtr dwDrawStage;
        public IntPtr hdc;
        public RECT rc;
        public IntPtr dwItemSpec;
        /// <summary>
        /// uItemState holds CDIS bits such as SELECTED and FOCUS.
        /// </summary>
        public uint uItemState;
        public IntPtr lItemlParam;
    }
    #endregion
    #region NMLVCUSTOMDRAW 構造体 の定義
    public struct NMLVCUSTOMDRAW
    {
        public NMCUSTOMDRAW nmcd;
        /// <summary>
        /// The text and background colours are held as int COLORREF values.
        /// </summary>
        public int clrText;
        public int clrTextBk;
        public int iSubItem;
    }
    #endregion
}
