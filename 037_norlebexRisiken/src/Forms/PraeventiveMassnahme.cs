/*
 * A user control that edits one preventive measure: a BindingSource bound to that object feeds the
 * name and goal text boxes and the five effect check boxes. The kind and status radio groups are
 * held as integer codes, and each click writes the code back into the measure. Assigning Massnahme
 * loads the object into the bindings, the radio groups, the details control, the interactions
 * text, the insurance selector and the attachment list. Later edits flow back through the click
 * handlers, the Validated event and the attachment dialog event. Picking the insurance kind
 * disables three effect boxes and switches some labels to insurance wording.
 */
using System;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Attachments;
using Evdavik.BaseCtrl;
using Evdavik.Basics;
using Evdavik.Documents;
using teldarel.data;
using ICentralServiceProvider = Evdavik.ICentralServiceProvider;
using Evdavik.Services;
using Central = Evdavik.Central;
using Services = Evdavik.Services;

namespace norlebex.Risiken.Forms
{
    public partial class PraeventiveMassnahme : UserControl, ICultureChanged    
    {
        /// <summary>
        /// Each one pairs radio buttons with integer codes, kind 1 to 3 and status 1 to 4, added in
        /// the constructor; Art and Status read and set the selection through check.
        /// </summary>
        readonly RadioCollection<int> m_Art;
        readonly RadioCollection<int> m_Status;

        public PraeventiveMassnahme()
        {
            InitializeComponent();
            Evdavik.Basics.ResourceCulture.Handle( this );

           m_Art = new RadioCollection<int>();
            m_Art.add( Art1, 1 );
            m_Art.add( Art2, 2 );
            m_Art.add( Art3, 3 );

            m_Status = new RadioCollection<int>();
            m_Status.add( Status1, 1 );
            m_Status.add( Status2, 2 );
            m_Status.add( Status3, 3 );
            m_Status.add( Status4, 4 );

            // Wired only after every button is added; each click copies the selected code straight
            // into the current measure object.
            m_Art.clicked += Art_clicked;
            m_Status.clicked += Status_clicked;
        }


        void Status_clicked()
        {
            Massnahme.Status = Status;
        }

        void Art_clicked()
        {
            Massnahme.Art = Art;
            // The selector shows only while the kind equals the data type's insurance constant.
            VersicherungsBox.Visible = Art == teldarel.data.Massnahme.ArtVersicherung;
        }


        /// <summary>
        /// This sets the non-insurance labels, then the insurance wording if that kind is selected.
        /// </summary>
        public void OnCultureChanged()
        {
            ILocalizeString loc = Services._CentralServices.Translator( Central.Instance );
            LBezeichnung.Text = loc[ "Massnahmen.Bezeichnung" ];
            LZielsetzung.Text = loc[ "Massnahmen.Zielsetzung" ];
            LArt.Text = loc[ "Massnahmen.Art" ];
            LStatus.Text = loc[ "Massnahmen.Status" ];
            LWirkungsweise.Text = loc[ "Massnahmen.Wirkungsweise" ];
            LBeschreibung.Text = loc[ "Massnahmen.Beschreibung" ];
            
            Art1.Text = loc[ "Massnahme.MitProjekt" ];
            Art2.Text = loc[ "Massnahme.OhneProjekt" ];
            Art3.Text = loc[ "Massnahme.Versicherung" ];

            Status1.Text = loc[ "Massnahme.vorhanden" ];
            Status2.Text = loc[ "Massnahme.InEinführung" ];
            Status3.Text = loc[ "Massnahme.konkretePlanung" ];
            Status4.Text = loc[ "Massnahme.angedacht" ];

            Wirkung1.Text = loc[ "Massnahme.vermeiden" ];
            Wirkung2.Text = loc[ "Massnahme.reduzieren" ];
            Wirkung3.Text = loc[ "Massnahme.begrenzen" ];
            Wirkung4.Text = loc[ "Massnahme.überwälzen" ];
            Wirkung5.Text = loc[ "Massnahme.nichtabsicherbar" ];
            // Runs after the generic labels because the lines above overwrite the Status4, LStatus
            // and LWirkungsweise texts that insurance mode replaces.
            if( Art3.Checked )
                VersicherungAktiviert();
            
        }

        /// <summary>
        /// Passes straight through to the insurance selector's list.
        /// </summary>
        public Versicherungen Versicherungen {
            get
            {
                return VersicherungsBox.Versicherungen;
            }
            set { VersicherungsBox.Versicherungen = value; }
        }

        public int Status
        {
            get
            {
                return m_Status.check;
            }
            set
            {
                m_Status.check = value;
            }
        }

        public int Art
        {
            get
            {
                return m_Art.check;
            }
            set
            {
                m_Art.check = value;
                // Repeats the click handler's visibility rule, so loading a measure also shows or
                // hides the selector.
                VersicherungsBox.Visible = (value == teldarel.data.Massnahme.ArtVersicherung);
            }
        }

        [System.ComponentModel.Browsable( false )]
        [System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Hidden )]
        public teldarel.data.PraeventiveMassnahme Massnahme
        {
            // Holds null until a measure is assigned, because the designer sets DataSource to the
            // type and not to an instance.
            get { return praeventiveMassnahmeBindingSource.DataSource as teldarel.data.PraeventiveMassnahme; }
            set
            {
                // A null value is ignored, and the previous measure stays bound.
                if( value != null ) {
                    // Rebinding comes first, so the bound controls show the new object before the
                    // radio groups and other controls are filled.
                    praeventiveMassnahmeBindingSource.DataSource = value;

                    Art = value.Art;
                    Status = value.Status;
                   
                    massnahmeDetails1.Massnahme = value;
                    // The interactions box has no data binding, so it is filled here and written
                    // back in wechselwirkungen_Validated.
                    wechselwirkungen.Text = value.wechselwirkungen;
                    VersicherungsBox.SelectedVersicherung = value.versicherung;
                    AttachmentControl1.AttList = value. Attachments;
                }
            }


            }

        private void Status1_CheckedChanged( object sender, EventArgs e )
        {
        }


        private void AttachmentControl1_DialogClosed()
        {
            // The attachment list is copied back into the measure only when the dialog closes.
            Massnahme.Attachments = AttachmentControl1.AttList;
        }

        private void wechselwirkungen_Validated( object sender, EventArgs e )
        {
            // Runs only once focus leaves the box and validation passes, so the text in between is
            // not yet in the measure.
            Massnahme.wechselwirkungen = wechselwirkungen.Text;
        }

        public void SetDocument( IDocument doc )

        {
            // Only the details control receives the document.
            massnahmeDetails1.SetDocument( doc );
            
        }


        /// <summary>
        /// CheckedChanged fires on both checking and unchecking, so these handlers also run when a
        /// button loses its selection.
        /// </summary>
        private void Art1_CheckedChanged_1( object sender, EventArgs e )
        {
            VersicherungDeaktiviert();
        }


        private void Art2_CheckedChanged( object sender, EventArgs e )
        {
            VersicherungDeaktiviert();
        }


        private void Art3_CheckedChanged( object sender, EventArgs e )
        {
            VersicherungAktiviert();
        }

        /// <summary>
        /// Only the vermeiden, reduzieren and begrenzen boxes are disabled, and their bound values
        /// are left unchanged.
        /// </summary>
        private void VersicherungAktiviert()
        {
            ILocalizeString loc = Services._CentralServices.Translator( Central.Instance );
            Wirkung1.Enabled = false;
            Wirkung2.Enabled = false;
            Wirkung3.Enabled = false;
            Status4.Text = loc["Massnahme.nichtversichert"];
            LStatus.Text = loc[ "Massnahmen.VersicherungsStatus" ];
            LWirkungsweise.Text = loc[ "Massnahmen.VersicherungSoll" ];
        }

       /// <summary>
       /// Reverses VersicherungAktiviert by re-enabling the three boxes and restoring the same keys
       /// that OnCultureChanged uses.
       /// </summary>
       private void VersicherungDeaktiviert()
       {
           ILocalizeString loc = Services._CentralServices.Translator( Central.Instance );
            Wirkung1.Enabled = true;
            Wirkung2.Enabled = true;
            Wirkung3.Enabled = true;
            Status4.Text = loc[ "Massnahme.angedacht" ];
            LStatus.Text = loc[ "Massnahmen.Status" ];
            LWirkungsweise.Text = loc[ "Massnahmen.Wirkungsweise" ];
        }

    }


}
