/*
 * Keeps a RadComboBox's multi-selection and a bound collection in step in both directions, and
 * caps the selection at five items. Setting SelectedItems copies the bound list into the combo box
 * and hooks both change events. After that, each side's handler detaches both handlers, copies
 * across with Transfer, and reattaches them, so one copy does not start the opposite handler in a
 * loop. The bound value must also implement IList for any copying to happen.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using Telerik.Windows.Controls;
using System.Windows;

namespace ControlsApp.Behaviors
{
    public class SelectedMonthsBehavior : System.Windows.Interactivity.Behavior<RadComboBox>
    {
        /// <summary>
        /// The change callback moves the collection-changed subscription from the old value to the
        /// new one.
        /// </summary>
        public static readonly DependencyProperty SelectedItemsProperty =
        DependencyProperty.Register("SelectedItems", typeof(INotifyCollectionChanged), typeof(SelectedMonthsBehavior), new PropertyMetadata(OnSelectedItemsPropertyChanged));
        RadComboBox ComboBox
        {
            get { return base.AssociatedObject; }
        }

        public INotifyCollectionChanged SelectedItems
        {
            get { return (INotifyCollectionChanged)GetValue(SelectedItemsProperty); }
            set { SetValue(SelectedItemsProperty, value); }
        }

        private static void OnSelectedItemsPropertyChanged(DependencyObject target, DependencyPropertyChangedEventArgs args)
        {
            var oldRef = args.OldValue as INotifyCollectionChanged;
            if (oldRef != null)
            {
                oldRef.CollectionChanged -= ((SelectedMonthsBehavior)target).ContextSelectedItems_CollectionChanged;
            }
            var chartRef = args.NewValue as INotifyCollectionChanged;
            if (chartRef != null)
            {
                var behavior = (SelectedMonthsBehavior)target;
                // The new list is copied into the combo box before events are hooked, so the first
                // sync goes from the bound side to the combo box.
                behavior.UpdateTransfer(args.NewValue);
                chartRef.CollectionChanged += behavior.ContextSelectedItems_CollectionChanged;
            }
        }

        //From context items bind selected items in the combo box
        private void UpdateTransfer(object items)
        {
            Transfer(items as IList, ComboBox.SelectedItems);
            // Removing before adding keeps exactly one handler attached when SelectedItems is set
            // again.
            ComboBox.SelectionChanged -= ComboSelectionChanged;
            ComboBox.SelectionChanged += ComboSelectionChanged;
        }

        void ContextSelectedItems_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            UnsubscribeFromEvents();
            Transfer(SelectedItems as IList, ComboBox.SelectedItems);
            SubscribeToEvents();
        }

        private void ComboSelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            UnsubscribeFromEvents();
            // With five or fewer selected items, the selection is pushed to the bound list. With
            // more, the last element of the combo box selection is removed instead, and the bound
            // list keeps its previous contents. Example: picking a sixth month gives a count of 6,
            // so one item is removed and 5 remain.
            if(ComboBox.SelectedItems!=null && ComboBox.SelectedItems.Count <= 5)
            {
                Transfer(ComboBox.SelectedItems, SelectedItems as IList);
            }
            else
            {
                var obj = ComboBox.SelectedItems[ComboBox.SelectedItems.Count - 1];
                if (obj != null)
                {
                    ComboBox.SelectedItems.Remove(obj);
                }
            }
            SubscribeToEvents();
        }

        private void SubscribeToEvents()
        {
            ComboBox.SelectionChanged += ComboSelectionChanged;
            if (SelectedItems != null)
            {
                SelectedItems.CollectionChanged += ContextSelectedItems_CollectionChanged;
            }
        }

        private void UnsubscribeFromEvents()
        {
            ComboBox.SelectionChanged -= ComboSelectionChanged;
            if (SelectedItems != null)
            {
                SelectedItems.CollectionChanged -= ContextSelectedItems_CollectionChanged;
            }
        }

        public static void Transfer(IList source, IList target)
        {
            // Copies nothing when the source holds more than five items, so this method never
            // grows a target past five.
            if (source == null || target == null || source.Count > 5)
            {
                return;
            }
            target.Clear();
            target.AddRange(source);
        }
    }
}
