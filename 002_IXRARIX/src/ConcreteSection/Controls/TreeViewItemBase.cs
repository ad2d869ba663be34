/*
 * A base for tree view item models that raises PropertyChanged whenever IsSelected or IsExpanded
 * is set, so bound tree items can follow selection and expansion.
 */
#nullable enable

using System.ComponentModel;

#pragma warning disable CS8618 // Non-nullable variable must contain a non-null value when exiting constructor. Consider declaring as nullable.

namespace IXRARIX.ConcreteSection.Controls
{
   public class TreeViewItemBase : INotifyPropertyChanged
   {
      private bool mIsSelected;
      private bool mIsExpanded;

      // Allows binding to the Selected flag
      public bool IsSelected
      {
         get => mIsSelected;
         set
         {
            // Notifies even when the value is unchanged.
            mIsSelected = value;
            NotifyPropertyChanged(nameof(IsSelected));
         }
      }

      public bool IsExpanded
      {
         get => mIsExpanded;
         set
         {
            mIsExpanded = value;
            NotifyPropertyChanged(nameof(IsExpanded));
         }
      }

      /// <summary>
      /// Has the same effect as setting IsExpanded to true: sets the field, then raises the same
      /// notification.
      /// </summary>
      public void RestoreExpandedState()
      {
         mIsExpanded = true;
         NotifyPropertyChanged(nameof(IsExpanded));
      }

      public event PropertyChangedEventHandler? PropertyChanged;

      public void NotifyPropertyChanged(string propName) 
         => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propName));
   }
}
