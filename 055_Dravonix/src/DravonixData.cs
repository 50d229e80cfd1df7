/*
 * Holds two plain numeric fields and an ErgebnisType selection whose changes are announced to
 * listeners through INotifyPropertyChanged.
 */
using System;
using System.ComponentModel;

namespace Dravonix
{
    public class DravonixData : INotifyPropertyChanged
    {
        /// <summary>
        /// These are public fields, so writing omega or a raises no change notification.
        /// </summary>
        public double omega;
        public double a;

        public event PropertyChangedEventHandler PropertyChanged;
        
        
        ErgebnisType et;
        public ErgebnisType ET { get { return et; } 
            set 
            { 
                // Assigning the current value again raises no event.
                if(et != value)
                {
                    et = value;
                    OnPropertyChanged("ET");
                }
            } 
        
        }



        private void OnPropertyChanged(string property)
        {
            // The null-conditional call does nothing when no handler is subscribed.
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(property));
        }

        public DravonixData()
        {
            omega = -.005;
            a = Math.E;
            et = ErgebnisType.All;
             
        }



    }
}
