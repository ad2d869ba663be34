/*
 * Status entries for a status display. An abstract base holds the text, an optional control name,
 * a tooltip and report tables, and two concrete kinds compute the image, font weight, colour, text
 * decorations and cursor once in their constructors from the status type. Each concrete kind has a
 * static separator instance with a fixed caption. An entry is underlined when it has tables or a
 * non-empty control name, and only underlined entries get the hand cursor. Constructor order
 * matters: the helpers read the StatusType and Decorations properties, which return the fields
 * assigned just before them.
 */
#nullable enable

using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using IXRARIX.Core.Properties;
using IXRARIX.Data.Report;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;

#pragma warning disable CS8618 // Non-nullable variable must contain a non-null value when exiting constructor. Consider declaring as nullable.

namespace IXRARIX.ConcreteSection.Controls
{
   internal class GenericItem : StatusItem
   {
      /// <summary>
      /// Created with null control, tooltip and tables, so it gets empty tables, no underline, the
      /// arrow cursor, a null image, bold text and MidnightBlue.
      /// </summary>
      private static readonly GenericItem mSeperator = new(StatusType.Seperator, "Model Status", null, null, null);
      private readonly StatusType mStatusType;
      private readonly string mImageName;
      private readonly FontWeight mFontWeight;
      private readonly Brush mStatusColor;
      private readonly TextDecorationCollection mDecorations;
      private readonly Cursor mCursor;

      public static GenericItem Seperator => mSeperator;

      public GenericItem(StatusType statusType, string name, string control, string toolTip, IReadOnlyList<IReportTable> tables)
         : base(name, control, toolTip, tables)
      {
         mStatusType = statusType;
         // StatusType returns mStatusType, so this and the next three lines must come after the
         // assignment above.
         mImageName = GetImage(StatusType);
         mFontWeight = GetFontWeight(StatusType);
         mStatusColor = GetStatusColor(StatusType);
         // Uses Tables and Control, which the base constructor has already set.
         mDecorations = GetDecorations();
         // Reads Decorations, which returns mDecorations, so this must follow the line above.
         mCursor = GetCursor(Decorations);
      }

      public override StatusType StatusType => mStatusType;

      public override string ImageName => mImageName;

      public override FontWeight FontWeight => mFontWeight;

      public override Brush StatusColor => mStatusColor;

      public override TextDecorationCollection Decorations => mDecorations;

      public override Cursor Cursor => mCursor;

      /// <summary>
      /// Example: no tables but Control is not empty, so the text is underlined and GetCursor later
      /// returns Cursors.Hand. With no tables and an empty or null Control, an empty collection is
      /// returned and the cursor is the arrow.
      /// </summary>
      protected override TextDecorationCollection GetDecorations()
         => Tables.Any() || !string.IsNullOrEmpty(Control)
            ? TextDecorations.Underline
            : new TextDecorationCollection();
   }

   /// <summary>
   /// Adds no behaviour to GenericItem; only the type differs.
   /// </summary>
   internal sealed class LoadStatusItem : GenericItem
   {
      public LoadStatusItem(StatusType statusType, string name, string control, string toolTip, IReadOnlyList<IReportTable> tables)
         : base(statusType, name, control, toolTip, tables)
      {
      }
   }

   internal sealed class AnalysisItem : StatusItem
   {
      /// <summary>
      /// Same as the GenericItem separator but with its own caption.
      /// </summary>
      private static readonly AnalysisItem mSeperator = new(StatusType.Seperator, "FEA Results", null, null, null);
      private readonly StatusType mStatusType;
      private readonly string mImageName;
      private readonly FontWeight mFontWeight;
      private readonly Brush mStatusColor;
      private readonly TextDecorationCollection mDecorations;
      private readonly Cursor mCursor;

      public static AnalysisItem Seperator => mSeperator;

      public AnalysisItem(StatusType statusType, string name, string control, string toolTip, IReadOnlyList<IReportTable> tables)
         : base(name, control, toolTip, tables)
      {
         // Must be assigned first, because the following helper calls read StatusType, which
         // returns this field.
         mStatusType = statusType;
         mImageName = GetImage(StatusType);
         mFontWeight = GetFontWeight(StatusType);
         mStatusColor = GetStatusColor(StatusType);
         mDecorations = GetDecorations();
         mCursor = GetCursor(Decorations);
      }

      public override StatusType StatusType => mStatusType;

      public override string ImageName => mImageName;

      public override FontWeight FontWeight => mFontWeight;

      public override Brush StatusColor => mStatusColor;

      public override TextDecorationCollection Decorations => mDecorations;

      public override Cursor Cursor => mCursor;

      protected override TextDecorationCollection GetDecorations()
         => Tables.Any() || !string.IsNullOrEmpty(Control)
            ? TextDecorations.Underline
            : new TextDecorationCollection();
   }

   internal abstract class StatusItem
   {
      private readonly string mStatusText;
      private readonly string mControl;
      private readonly string mToolTip;
      private readonly IReadOnlyList<IReportTable> mTables;

      public abstract StatusType StatusType { get; }

      public virtual string StatusText => mStatusText;

      public string Control => mControl;

      public virtual string ToolTip => mToolTip;

      public IReadOnlyList<IReportTable> Tables => mTables;

      public abstract string? ImageName { get; }

      public abstract FontWeight FontWeight { get; }

      public abstract Brush StatusColor { get; }

      public abstract TextDecorationCollection Decorations { get; }

      public abstract Cursor Cursor { get; }

      internal StatusItem(string name, string control, string toolTip, IReadOnlyList<IReportTable> tables)
      {
         mStatusText = name;
         mControl = control;
         mToolTip = toolTip;
         // Null tables become an empty list, so Tables.Any() in GetDecorations never gets a null.
         mTables = tables ?? ImmutableList<IReportTable>.Empty;
      }

      protected string GetImage(StatusType status)
      {
         // Any StatusType value not listed throws, so a new enum member needs a case here.
         // Separators have no image.
         return status switch {
            StatusType.Okay => "pack://application:,,,/Resources/200-ok2.png",
            StatusType.Warning => "pack://application:,,,/Resources/202-exclamation.png",
            StatusType.Failure => "pack://application:,,,/Resources/201-delete2.png",
            StatusType.Seperator => null,
            _ => throw new ArgumentOutOfRangeException(nameof(status), string.Format(Resources.AddedANewEnumValue, nameof(StatusType)))
         };
      }

      /// <summary>
      /// Only failures and separators are bold; Okay and Warning use the normal weight.
      /// </summary>
      protected FontWeight GetFontWeight(StatusType status)
         => status is StatusType.Failure or StatusType.Seperator
            ? FontWeights.Bold
            : FontWeights.Normal;

      /// <summary>
      /// Okay and any other unlisted value fall through to black.
      /// </summary>
      protected Brush GetStatusColor(StatusType status)
         => status switch {
            StatusType.Seperator => Brushes.MidnightBlue,
            StatusType.Failure => Brushes.Red,
            StatusType.Warning => Brushes.DarkGoldenrod,
            _ => Brushes.Black
         };

      protected abstract TextDecorationCollection GetDecorations();

      /// <summary>
      /// The hand cursor is used only when the decorations equal TextDecorations.Underline, which
      /// GetDecorations returns for entries with tables or a control name.
      /// </summary>
      protected Cursor GetCursor(TextDecorationCollection decorations)
         => decorations.Equals(TextDecorations.Underline)
            ? Cursors.Hand
            : Cursors.Arrow;
   }
}
