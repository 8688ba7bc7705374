/*
 * Describes one control in a dialog: its id and its dialog and parent links, its grid position and
 * sizes as bytes, labels, bound database column, type, style, format, sort order and trigger
 * number. On top of these it keeps a set of function items, read and written as strings through
 * GetFunktionItemValue and SetFunktionItemValue and addressed by the nested ItemNameEnum.
 */
using System;
using System.Runtime.InteropServices;

namespace CynoDor.Contracts.Developer
{
  [CLSCompliant(true), ComVisible(false)]
  public interface IGcfControlInfo
  {
    long Id { get; set; }
    long DialogId { get; set; }
    long ParentControlId { get; set; }
    /// <summary>
    /// Zeile, Spalte, the widths and Hoehe are bytes, so each ranges from 0 to 255.
    /// </summary>
    byte Zeile { get; set; }
    byte Spalte { get; set; }
    string Text1 { get; set; }
    byte Breite1 { get; set; }
    bool Oben1 { get; set; }
    string DbSpalte { get; set; }
    byte Hoehe { get; set; }
    byte Breite { get; set; }
    string Text2 { get; set; }
    byte Breite2 { get; set; }
    string Typ { get; set; }
    bool Zugriff { get; set; }
    string Style { get; set; }
    string Format { get; set; }
    int Sortierung { get; set; }
    int Trigger { get; set; }

    string GetFunktionItemValue(ItemNameEnum itemName);

    void SetFunktionItemValue(ItemNameEnum itemName, string value);

    /// <summary>
    ///   ItemName
    /// </summary>
    public enum ItemNameEnum : byte
    {
      /// <summary>
      /// The enum is byte-backed. 0x0C, 0x14, 0x16 and 0x2C through 0x61 have no member, so casting
      /// one of those bytes gives an unnamed value.
      /// </summary>
      HideNew = 0x00,
      HideDelete = 0x01,
      LinkId = 0x02,
      DialogId = 0x03,
      ListId = 0x04,
      Table = 0x05,
      Value = 0x06,
      Typ = 0x07,
      Width = 0x08,
      Path = 0x09,
      PictureControl = 0x0A,
      PictureColumn = 0x0B,
      PictureIndex = 0x0D,
      Dock = 0x0E,
      DialogBoxId = 0x0F,
      ShowCancel = 0x10,
      ExpandLevel = 0x11,
      AlwaysNew = 0x12,
      OnlyRead = 0x13,
      Order = 0x15,
      KeyCol = 0x17,
      Fkt = 0x18,
      FktTab = 0x19,
      DefaultValue = 0x1A,
      AutoApply = 0x1B,
      CancelCriteria = 0x1C,
      Values = 0x1D,
      CancelCol = 0x1E,
      TypCol = 0x1F,
      Columns = 0x20,
      File = 0x21,
      FktCondition = 0x22,
      OrderBy = 0x23,
      DropTableId = 0x24,
      DoubleClickAction = 0x25,
      Filter = 0x26,
      NegativeStyle = 0x27,
      RadioGroup = 0x28,
      Default = 0x29,
      SelectOnRowChange = 0x2A,
      RefreshParent = 0x2B,
      Command = 0x62,
      SpecialAction = 0x63,
      /// <summary>
      /// Written in decimal: 100 is 0x64, the value right after SpecialAction.
      /// </summary>
      SpecialLink = 100
    }
  }
}
