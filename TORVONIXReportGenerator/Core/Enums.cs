/*
 * Defines the enumerations the report core uses for colour, text and vertical alignment, borders,
 * font weight, background repeat, markup type, page-break placement and data source.
 */
using System;

namespace TORVONIXReportGenerator.Core
{
    /// <summary>
    /// Basic colors defined in RDLC
    /// </summary>
    public enum RdlColor
    {
        Black,
        White, 
        Gray, 
        DarkBlue,
        Aqua,
        Red,
        Maroon
    }

    public enum TextAlign
    {
        /// <summary>
        /// In the enums that list Default first, Default is the value a field of that type holds
        /// until it is set.
        /// </summary>
        Default,
        General, 
        Left,
        Center,
        Right
    }

    public enum VerticalAlign
    {
        Default,
        Top,
        Middle,
        Bottom
    }

    public enum BorderStyle
    {
        Default,
        None,
        Dotted,
        Dashed,
        Solid,
        Double,
        DashDot,
        DashDotDot
    }

    public enum FontWeight
    {
        Default,
        Thin,
        ExtraLight,
        Light,
        Normal,
        Medium,
        SemiBold,
        Bold,
        ExtraBold,
        Heavy
    }

    public enum BackgroundRepeat
    {
        Default,
        Repeat,
        RepeatX,
        RepeatY,
        Clip
    }

    public enum MarkupType
    {
        None,
        HTML
    }

    public enum BreakLocation
    {
        /// <summary>
        /// Start is the value the normal-stage builder passes to AddPageBreak before its section
        /// header.
        /// </summary>
        Start,
        End
    }

    public enum Source
    {
        External,
        Embedded,
        Database
    }
}
