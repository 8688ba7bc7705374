/*
 * Describes one stored plot configuration per row: identity and ownership fields, paper, scale,
 * margin and rotation settings, selection drawing options, and arrow and grid styles. It also has
 * repeated slots numbered 1 to 12 for text, images and scale bars, plus two table slots. The
 * constructor defines every column with its CLR type and, for text, its maximum length. Unlike the
 * other typed tables here, the row class has no properties. Values are read and written through
 * the indexer using the Col constants, and callers cast each object to the column's type and check
 * for DBNull themselves.
 */
using System;
using System.Data;

namespace CynoDor.Project.Contracts.Config.Tables
{
    public class GmPlotConfig : DataTable
    {
        /// <summary>
        /// Becomes TableName. Unlike gmLink and the gmMeta tables it has no "gm" prefix, so looking
        /// it up by name in a DataSet needs "PlotConfig".
        /// </summary>
        public const string Name = "PlotConfig";

        public const string ColId = "Id";
        public const string ColMacroId = "MacroId";
        public const string ColName = "Name";
        /// <summary>
        /// Name and Owner are text columns of up to 50 characters each.
        /// </summary>
        public const string ColOwner = "Owner";

        /// <summary>
        /// Shared and UserStatus are declared in this order but added in reverse below. Column
        /// ordinals follow the Columns.Add order, so counting from 0 UserStatus is column 4 and
        /// Shared is column 5.
        /// </summary>
        public const string ColShared = "Shared";
        public const string ColUserStatus = "UserStatus";

        /// <summary>
        /// Scale, paper and orientation are stored as plain int values, and this table does not map
        /// them to named values.
        /// </summary>
        public const string ColScale = "Scale";
        public const string ColUserScale = "UserScale";
        public const string ColPaper = "Paper";
        public const string ColUserPaperX = "UserPaperX";
        public const string ColUserPaperY = "UserPaperY";
        public const string ColOrientation = "Orientation";
        /// <summary>
        /// The margins are double columns, so fractional values keep their precision; the schema
        /// sets no unit.
        /// </summary>
        public const string ColMarginTop = "MarginTop";
        public const string ColMarginBottom = "MarginBottom";
        public const string ColMarginLeft = "MarginLeft";
        public const string ColMarginRight = "MarginRight";
        /// <summary>
        /// Rotation is a short column, with a range of -32768 to 32767, and RotationAuto is a
        /// separate bool flag.
        /// </summary>
        public const string ColRotation = "Rotation";
        public const string ColRotationAuto = "RotationAuto";
        public const string ColUseZoom = "UseZoom";
        /// <summary>
        /// The Sel columns mix three bool flags, two text columns of up to 50 characters and one
        /// int, so each must be read with its own type.
        /// </summary>
        public const string ColSelCenter = "SelCenter";
        public const string ColSelMulti = "SelMulti";
        public const string ColSelPen = "SelPen";
        public const string ColSelBrush = "SelBrush";
        public const string ColSelTrans = "SelTrans";

        /// <summary>
        /// There are six arrow style slots, all int except ArrowStyle5, which is a string column of
        /// up to 50 characters, so casting it to int fails.
        /// </summary>
        public const string ColArrowStyle1 = "ArrowStyle1";
        public const string ColArrowStyle2 = "ArrowStyle2";
        public const string ColArrowStyle3 = "ArrowStyle3";
        public const string ColArrowStyle4 = "ArrowStyle4";
        public const string ColArrowStyle5 = "ArrowStyle5";
        public const string ColArrowStyle6 = "ArrowStyle6";
        
        /// <summary>
        /// Three int grid style columns are followed by the int GridSpace and GridSize.
        /// </summary>
        public const string ColGridStyle1 = "GridStyle1";
        public const string ColGridStyle2 = "GridStyle2";
        public const string ColGridStyle3 = "GridStyle3";
        /// <summary>
        /// GridSpace and GridSize are single values, not numbered slots like the style columns.
        /// </summary>
        public const string ColGridSpace = "GridSpace";
        public const string ColGridSize = "GridSize";

        /// <summary>
        /// TextPos, TextValue, TextSize, ImgName, ImgHeight and ScaleBar each have one column per
        /// index from 1 to 12. A slot's column name is the prefix joined with its number:
        /// "TextValue" + 3 gives "TextValue3", which equals ColTextValue3.
        /// </summary>
        public const string ColTextPos1 = "TextPos1";
        public const string ColTextPos2 = "TextPos2";
        public const string ColTextPos3 = "TextPos3";
        public const string ColTextPos4 = "TextPos4";
        public const string ColTextPos5 = "TextPos5";
        public const string ColTextPos6 = "TextPos6";
        public const string ColTextPos7 = "TextPos7";
        public const string ColTextPos8 = "TextPos8";
        public const string ColTextPos9 = "TextPos9";
        public const string ColTextPos10 = "TextPos10";
        public const string ColTextPos11 = "TextPos11";
        public const string ColTextPos12 = "TextPos12";
        public const string ColTextValue1 = "TextValue1";
        public const string ColTextValue2 = "TextValue2";
        public const string ColTextValue3 = "TextValue3";
        public const string ColTextValue4 = "TextValue4";
        public const string ColTextValue5 = "TextValue5";
        public const string ColTextValue6 = "TextValue6";
        public const string ColTextValue7 = "TextValue7";
        public const string ColTextValue8 = "TextValue8";
        public const string ColTextValue9 = "TextValue9";
        public const string ColTextValue10 = "TextValue10";
        public const string ColTextValue11 = "TextValue11";
        public const string ColTextValue12 = "TextValue12";
        public const string ColTextSize1 = "TextSize1";
        public const string ColTextSize2 = "TextSize2";
        public const string ColTextSize3 = "TextSize3";
        public const string ColTextSize4 = "TextSize4";
        public const string ColTextSize5 = "TextSize5";
        public const string ColTextSize6 = "TextSize6";
        public const string ColTextSize7 = "TextSize7";
        public const string ColTextSize8 = "TextSize8";
        public const string ColTextSize9 = "TextSize9";
        public const string ColTextSize10 = "TextSize10";
        public const string ColTextSize11 = "TextSize11";
        public const string ColTextSize12 = "TextSize12";
        /// <summary>
        /// TextFont has no numbered variants, unlike the twelve text slots around it.
        /// </summary>
        public const string ColTextFont = "TextFont";
        public const string ColImgName1 = "ImgName1";
        public const string ColImgName2 = "ImgName2";
        public const string ColImgName3 = "ImgName3";
        public const string ColImgName4 = "ImgName4";
        public const string ColImgName5 = "ImgName5";
        public const string ColImgName6 = "ImgName6";
        public const string ColImgName7 = "ImgName7";
        public const string ColImgName8 = "ImgName8";
        public const string ColImgName9 = "ImgName9";
        public const string ColImgName10 = "ImgName10";
        public const string ColImgName11 = "ImgName11";
        public const string ColImgName12 = "ImgName12";
        public const string ColImgHeight1 = "ImgHeight1";
        public const string ColImgHeight2 = "ImgHeight2";
        public const string ColImgHeight3 = "ImgHeight3";
        public const string ColImgHeight4 = "ImgHeight4";
        public const string ColImgHeight5 = "ImgHeight5";
        public const string ColImgHeight6 = "ImgHeight6";
        public const string ColImgHeight7 = "ImgHeight7";
        public const string ColImgHeight8 = "ImgHeight8";
        public const string ColImgHeight9 = "ImgHeight9";
        public const string ColImgHeight10 = "ImgHeight10";
        public const string ColImgHeight11 = "ImgHeight11";
        public const string ColImgHeight12 = "ImgHeight12";
        public const string ColScaleBar1 = "ScaleBar1";
        public const string ColScaleBar2 = "ScaleBar2";
        public const string ColScaleBar3 = "ScaleBar3";
        public const string ColScaleBar4 = "ScaleBar4";
        public const string ColScaleBar5 = "ScaleBar5";
        public const string ColScaleBar6 = "ScaleBar6";
        public const string ColScaleBar7 = "ScaleBar7";
        public const string ColScaleBar8 = "ScaleBar8";
        public const string ColScaleBar9 = "ScaleBar9";
        public const string ColScaleBar10 = "ScaleBar10";
        public const string ColScaleBar11 = "ScaleBar11";
        public const string ColScaleBar12 = "ScaleBar12";
        /// <summary>
        /// The Tab columns come in only two slots, 1 and 2: int position, rows, size and title
        /// size, and string comment and title.
        /// </summary>
        public const string ColTabPos1 = "TabPos1";
        public const string ColTabPos2 = "TabPos2";
        public const string ColTabCom1 = "TabCom1";
        public const string ColTabCom2 = "TabCom2";
        public const string ColTabRows1 = "TabRows1";
        public const string ColTabRows2 = "TabRows2";
        public const string ColTabSize1 = "TabSize1";
        public const string ColTabSize2 = "TabSize2";
        public const string ColTabTitle1 = "TabTitle1";
        public const string ColTabTitle2 = "TabTitle2";
        public const string ColTabTitleSize1 = "TabTitleSize1";
        public const string ColTabTitleSize2 = "TabTitleSize2";

        /// <summary>
        /// Every column keeps the default AllowDBNull, so a fresh row holds DBNull in each one
        /// until it is assigned. Reading such a column with a direct cast, such as (int)row[ColId],
        /// then throws InvalidCastException.
        /// </summary>
        public GmPlotConfig() : base()
        {
            TableName = Name;

            // Id is an int with no AutoIncrement or unique constraint set here, so callers supply
            // distinct values themselves.
            Columns.Add(new DataColumn(ColId, typeof(int)));
            // MacroId is typed Guid, the only Guid column in the table.
            Columns.Add(new DataColumn(ColMacroId, typeof(Guid)));
            Columns.Add(new DataColumn(ColName, typeof(string)) { MaxLength = 50 });
            Columns.Add(new DataColumn(ColOwner, typeof(string)) { MaxLength = 50 });
            Columns.Add(new DataColumn(ColUserStatus, typeof(int)));
            Columns.Add(new DataColumn(ColShared, typeof(bool)));

            Columns.Add(new DataColumn(ColScale, typeof(int)));
            Columns.Add(new DataColumn(ColUserScale, typeof(int)));
            Columns.Add(new DataColumn(ColPaper, typeof(int)));
            Columns.Add(new DataColumn(ColUserPaperX, typeof(int)));
            Columns.Add(new DataColumn(ColUserPaperY, typeof(int)));
            Columns.Add(new DataColumn(ColOrientation, typeof(int)));

            // MaxLength is set only on string columns; numeric, bool and Guid columns such as
            // these carry no length limit.
            Columns.Add(new DataColumn(ColMarginTop, typeof(double)));
            Columns.Add(new DataColumn(ColMarginBottom, typeof(double)));
            Columns.Add(new DataColumn(ColMarginLeft, typeof(double)));
            Columns.Add(new DataColumn(ColMarginRight, typeof(double)));

            Columns.Add(new DataColumn(ColRotation, typeof(short)));
            Columns.Add(new DataColumn(ColRotationAuto, typeof(bool)));
            Columns.Add(new DataColumn(ColUseZoom, typeof(bool)));
            Columns.Add(new DataColumn(ColSelCenter, typeof(bool)));
            Columns.Add(new DataColumn(ColSelMulti, typeof(bool)));

            // SelPen and SelBrush are capped at 50 characters.
            Columns.Add(new DataColumn(ColSelPen, typeof(string)) { MaxLength = 50 });
            Columns.Add(new DataColumn(ColSelBrush, typeof(string)) { MaxLength = 50 });
            Columns.Add(new DataColumn(ColSelTrans, typeof(int)));
            Columns.Add(new DataColumn(ColArrowStyle1, typeof(int)));
            Columns.Add(new DataColumn(ColArrowStyle2, typeof(int)));
            Columns.Add(new DataColumn(ColArrowStyle3, typeof(int)));
            Columns.Add(new DataColumn(ColArrowStyle4, typeof(int)));
            Columns.Add(new DataColumn(ColArrowStyle5, typeof(string)) { MaxLength = 50 });
            Columns.Add(new DataColumn(ColArrowStyle6, typeof(int)));
            Columns.Add(new DataColumn(ColGridStyle1, typeof(int)));
            Columns.Add(new DataColumn(ColGridStyle2, typeof(int)));
            Columns.Add(new DataColumn(ColGridStyle3, typeof(int)));
            Columns.Add(new DataColumn(ColGridSpace, typeof(int)));
            Columns.Add(new DataColumn(ColGridSize, typeof(int)));
            // TextPos is int for all twelve slots.
            Columns.Add(new DataColumn(ColTextPos1, typeof(int)));
            Columns.Add(new DataColumn(ColTextPos2, typeof(int)));
            Columns.Add(new DataColumn(ColTextPos3, typeof(int)));
            Columns.Add(new DataColumn(ColTextPos4, typeof(int)));
            Columns.Add(new DataColumn(ColTextPos5, typeof(int)));
            Columns.Add(new DataColumn(ColTextPos6, typeof(int)));
            Columns.Add(new DataColumn(ColTextPos7, typeof(int)));
            Columns.Add(new DataColumn(ColTextPos8, typeof(int)));
            Columns.Add(new DataColumn(ColTextPos9, typeof(int)));
            Columns.Add(new DataColumn(ColTextPos10, typeof(int)));
            Columns.Add(new DataColumn(ColTextPos11, typeof(int)));
            Columns.Add(new DataColumn(ColTextPos12, typeof(int)));
            // Each text value allows up to 254 characters, and a longer string throws
            // ArgumentException when assigned.
            Columns.Add(new DataColumn(ColTextValue1, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColTextValue2, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColTextValue3, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColTextValue4, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColTextValue5, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColTextValue6, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColTextValue7, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColTextValue8, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColTextValue9, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColTextValue10, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColTextValue11, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColTextValue12, typeof(string)) { MaxLength = 254 });
            // TextSize columns are short like Rotation, so sizes must fit in -32768 to 32767 and
            // read back as short, not int.
            Columns.Add(new DataColumn(ColTextSize1, typeof(short)));
            Columns.Add(new DataColumn(ColTextSize2, typeof(short)));
            Columns.Add(new DataColumn(ColTextSize3, typeof(short)));
            Columns.Add(new DataColumn(ColTextSize4, typeof(short)));
            Columns.Add(new DataColumn(ColTextSize5, typeof(short)));
            Columns.Add(new DataColumn(ColTextSize6, typeof(short)));
            Columns.Add(new DataColumn(ColTextSize7, typeof(short)));
            Columns.Add(new DataColumn(ColTextSize8, typeof(short)));
            Columns.Add(new DataColumn(ColTextSize9, typeof(short)));
            Columns.Add(new DataColumn(ColTextSize10, typeof(short)));
            Columns.Add(new DataColumn(ColTextSize11, typeof(short)));
            Columns.Add(new DataColumn(ColTextSize12, typeof(short)));
            Columns.Add(new DataColumn(ColTextFont, typeof(string)) { MaxLength = 50 });
            // Image names allow 254 characters like the text values, while their heights below are
            // double.
            Columns.Add(new DataColumn(ColImgName1, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColImgName2, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColImgName3, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColImgName4, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColImgName5, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColImgName6, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColImgName7, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColImgName8, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColImgName9, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColImgName10, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColImgName11, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColImgName12, typeof(string)) { MaxLength = 254 });
            // ImgHeight is double, so a direct cast to int throws InvalidCastException even for
            // whole numbers.
            Columns.Add(new DataColumn(ColImgHeight1, typeof(double)));
            Columns.Add(new DataColumn(ColImgHeight2, typeof(double)));
            Columns.Add(new DataColumn(ColImgHeight3, typeof(double)));
            Columns.Add(new DataColumn(ColImgHeight4, typeof(double)));
            Columns.Add(new DataColumn(ColImgHeight5, typeof(double)));
            Columns.Add(new DataColumn(ColImgHeight6, typeof(double)));
            Columns.Add(new DataColumn(ColImgHeight7, typeof(double)));
            Columns.Add(new DataColumn(ColImgHeight8, typeof(double)));
            Columns.Add(new DataColumn(ColImgHeight9, typeof(double)));
            Columns.Add(new DataColumn(ColImgHeight10, typeof(double)));
            Columns.Add(new DataColumn(ColImgHeight11, typeof(double)));
            Columns.Add(new DataColumn(ColImgHeight12, typeof(double)));
            Columns.Add(new DataColumn(ColScaleBar1, typeof(int)));
            Columns.Add(new DataColumn(ColScaleBar2, typeof(int)));
            Columns.Add(new DataColumn(ColScaleBar3, typeof(int)));
            Columns.Add(new DataColumn(ColScaleBar4, typeof(int)));
            Columns.Add(new DataColumn(ColScaleBar5, typeof(int)));
            Columns.Add(new DataColumn(ColScaleBar6, typeof(int)));
            Columns.Add(new DataColumn(ColScaleBar7, typeof(int)));
            Columns.Add(new DataColumn(ColScaleBar8, typeof(int)));
            Columns.Add(new DataColumn(ColScaleBar9, typeof(int)));
            Columns.Add(new DataColumn(ColScaleBar10, typeof(int)));
            Columns.Add(new DataColumn(ColScaleBar11, typeof(int)));
            Columns.Add(new DataColumn(ColScaleBar12, typeof(int)));
            Columns.Add(new DataColumn(ColTabPos1, typeof(int)));
            Columns.Add(new DataColumn(ColTabPos2, typeof(int)));
            // TabCom allows 254 characters, while TabTitle below allows only 50.
            Columns.Add(new DataColumn(ColTabCom1, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColTabCom2, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColTabRows1, typeof(int)));
            Columns.Add(new DataColumn(ColTabRows2, typeof(int)));
            Columns.Add(new DataColumn(ColTabSize1, typeof(int)));
            Columns.Add(new DataColumn(ColTabSize2, typeof(int)));
            Columns.Add(new DataColumn(ColTabTitle1, typeof(string)) { MaxLength = 50 });
            Columns.Add(new DataColumn(ColTabTitle2, typeof(string)) { MaxLength = 50 });
            // TabTitleSize is int, unlike TextSize, which is short; reading one with the other's
            // type by direct cast throws.
            Columns.Add(new DataColumn(ColTabTitleSize1, typeof(int)));
            Columns.Add(new DataColumn(ColTabTitleSize2, typeof(int)));
        }

        #region Typed DataRow
        /// <summary>
        /// Returns the typed row. The cast holds because base.NewRow creates rows through
        /// NewRowFromBuilder, and the row stays detached until it is added to Rows.
        /// </summary>
        public GmPlotConfigRow NewRow()
        {
            return (GmPlotConfigRow)base.NewRow();
        }

        /// <summary>
        /// Reported to the base table as the row type, so the row arrays it creates match the rows
        /// that NewRowFromBuilder builds.
        /// </summary>
        protected override Type GetRowType()
        {
            return typeof(GmPlotConfigRow);
        }

        /// <summary>
        /// The base class calls this whenever it materializes a row, so every row in this table is
        /// a GmPlotConfigRow.
        /// </summary>
        protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
        {
            return new GmPlotConfigRow(builder);
        }

        /// <summary>
        /// This typed row has no accessors of its own, so code reads values with
        /// row[GmPlotConfig.ColScale] and the like and casts them to the column's type.
        /// </summary>
        public class GmPlotConfigRow : DataRow
        {
            /// <summary>
            /// The internal constructor keeps code outside this assembly from creating rows
            /// directly; the base table creates them through NewRowFromBuilder.
            /// </summary>
            internal GmPlotConfigRow(DataRowBuilder builder) : base(builder)
            {
            }
        }
        #endregion
    }
}
