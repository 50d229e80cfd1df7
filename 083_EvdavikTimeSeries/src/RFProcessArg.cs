namespace Evdavik.TimeSeries
{
    using System;
    using Evdavik.Destiny;
    using Evdavik.Sim;
    using System.Linq;

    /// <summary>
    /// Enthält Referenzen zu den Prozessen, die durchzuführen sind und dem Parameterworte-Set. Ist gleich dem Arguement das 
    /// der Prozesskette zum Wiederholen übergeben wird. Wird in RFEngien als Parameter für Threads verwenden damit diese
    /// synchron zueinander laufen (Specherzellen).
    /// </summary>
    public class RFProcessArg
    {
        /// <summary>
        /// Entitäten, die zu simulieren sind.
        /// </summary>
        public readonly RFProcessChain processes;
        /// <summary>
        /// Shared by every thread argument copied from the same sample; the copy constructor never
        /// clones it.
        /// </summary>
        public readonly RFParameterSet param;
        public Competence Competence { get; }
        public readonly RandomParameterIndex RandomIndex;
        public readonly String rfid;

        public readonly int MaxYears;

        /// <summary>
        /// Creates a new Argument
        /// </summary>
        /// <param name="rfid">The r/f processs identifier</param>
        /// <param name="index">The index of randomizers</param>
        /// <param name="param">The parameter set</param>
        /// <param name="chain">The process set.</param>
        public RFProcessArg(String rfid, RandomParameterIndex index, RFParameterSet param, RFProcessChain chain, int thread, int MaxYears)
        {
            this.rfid = rfid;
            RandomIndex = index;
            this.param = param;
            processes = chain;
            Competence = new Evdavik.Sim.Competence() { thread = thread };
            this.MaxYears = MaxYears;
        }

        /// <summary>
        /// Creates a new Argument
        /// </summary>
        /// <param name="param">The parameter set</param>
        /// <param name="chain">The process set.</param>
        public RFProcessArg(String rfid, RFParameterSet param, RFProcessChain chain, int thread, int MaxYears)
            : this(rfid, new RandomParameterIndex(), param, chain, thread, MaxYears)
        {

        }

        /// <summary>
        /// Copies share the same RandomIndex, parameter set and process chain with the sample; only
        /// the thread and MaxYears differ, so indices registered through one copy are seen by all.
        /// </summary>
        public RFProcessArg(RFProcessArg sample, int thread, int MaxYears)
            : this(sample.rfid, sample.RandomIndex, sample.param, sample.processes, thread, MaxYears)
        {
        }

        /// <summary>
        /// Returns the description of this object
        /// </summary>
        public override String ToString()
        {
            return "RF=" + rfid;
        }

        /// <summary>
        /// Gets or sets a random value according to the parameter key and the period set in the sample.
        /// </summary>
        /// <param name="sample">The sample that is providing information of the index (sample.Period) or where the
        /// value is to be write in.</param>
        /// <param name="key">The key of the index</param>
        /// <returns>The value associated</returns>
        public double this[IDispensation sample, string key]
        {
            // Resolves the key through RandomIndex first, so an unregistered key throws
            // InvalidProgramException before the sample is touched.
            get { return sample[this.RandomIndex[key]]; }
            set { sample[this.RandomIndex[key]] = value; }
        }

        /// <summary>
        /// Get the value of a parameter according to the current period increased with an offset in years. 
        /// </summary>
        public double this[IDispensation sample, string key, int offset]
        {
            // The offset is added to the sample's current period; with period 3 and offset -1,
            // year 2 is read. No range check is made here.
            get { return sample[sample.Period + offset, this.RandomIndex[key]]; }
        }

        /// <summary>
        /// Get the value of a parameter year not relative to current period.
        /// </summary>
        public double YearAbsolute(IDispensation sample, string key, int year)
        {
            return sample[year, this.RandomIndex[key]];
        }

        /// <summary>
        /// Initialisiert alle Dispenser die mit Hilfe der Kette an Prozessen verwendet werden die mit diesem
        /// Argument verbunden sind.
        /// </summary>
        /// <param name="sample">Der Storage mit den Dispensern.</param>
        public void InitializeSample(IDispensation sample, int years)
        {
            ((RandomParameter)sample).SetPeriod(0);

            // Runs after the period is reset to zero, so each process initializes its values as of
            // the first period. The cast assumes the sample is a RandomParameter.
            foreach (var proc in processes)
            {
                proc.InitializeSample(this, sample);
            }
        }

        /// <summary>
        /// Erzeugt die dispensere auf die die Prozesse festlegen. Diese hängen von der Parameterinitalisierung in den Prozessen ab.
        /// </summary>
        /// <param name="ri">Der Initlaizer </param>
        public void InitializeRandom(IRandomInitializer ri)
        {
            foreach (var proc in processes)
            {
                // Each process is validated against the parameter set before it registers its
                // randomizers, so a failing validation stops registration part way through the
                // chain.
                proc.Validate(param);
                proc.InitializeRandom(this, ri);

                ////Kanal für yearly Parameter erzeugen
                foreach (var p in proc.Parameters)
                {
                    // Only yearly double parameters get an extra channel; it is filled manually
                    // through a yearly buffer rather than drawn.
                    if (p.periodicity == ParamPeriodicity.Yearly && p.paramtype == ParamType.Double)
                    {
                        var name = RFProcessArg.InternalParameterName(p.name);

                        // Skips names already registered, so a yearly parameter shared by several
                        // processes gets one channel only.
                        if (!ri.Contains(name))
                        {
                            var idx = ri.Register(
                                name,
                                null,
                                Evdavik.Destiny.Destiny.Drawing.Manual,
                                YearlyBufferProvider.Instance);

                            RandomIndex[name] = idx;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Gibt den ewartungswert des Parameters zurück wie er in der Tabelle definiert wurde. Es wird NICHT 
        /// an den RandomDispatchern nachgesehen welchen Wert sie erwzielen! Damit ist minValue nicht der tatsächliche
        /// Mindestwert.
        /// </summary>
        /// <param name="key">The key for the parameter (name&amp;year since periodicity of parameters can't change)</param>
        /// <param name="year">The year for the parameter</param>
        public double Erwartungswert(string key, int year)
        {
            // Reads the configured table value directly; the cast assumes the stored value is a
            // double.
            return (double)param[key, year, ParamType.Double];
        }


        /// <summary>
        /// Special names which need to be encoded internally 
        /// </summary>
        private static readonly string[] specialparameternames = new string[]
        {
            "X", "Y", "R", "Z", "epsilon"
        };


        /// <summary>
        /// Convert from external to internal parameter name
        /// </summary>
        /// <param name="name">The external name</param>
        public static string InternalParameterName(string name)
        {
            // Appends "param" to reserved names so they cannot clash with channels of the same
            // name, for example "epsilon" becomes "epsilonparam".
            if (specialparameternames.Contains(name))
                return name + "param";
            else
                return name;
        }

        /// <summary>
        /// Convert from internal to external parameter name
        /// </summary>
        /// <param name="name">The internal name</param>
        public static string ExternalParameterName(string name)
        {
            // Only strips the suffix when the remainder is a reserved name, so "Xparam" maps back
            // to "X" while "Alphaparam" stays unchanged.
            if (name.EndsWith("param"))
            {
                string internName = name.Substring(0, name.Length - "param".Length);
                if (specialparameternames.Contains(internName))
                    return internName;
            }
            return name;
        }

        /// <summary>
        /// Called before execution, to prepare everything.
        /// </summary>
        public void Prepare(IDispensation disp, IDispensationBuffer buffer, out Evdavik.Destiny.Destiny destiny, out RandomInitializer ini, int thread)
        {
            var composer = new DestinyComposer();

            // The randomizers must be registered with the composer before the destiny is built
            // from it, so this order is required.
            ini = new RandomInitializer(this.rfid, composer);
            InitializeRandom(ini);
            destiny = new DestinyLife(composer);
            destiny.CreateDispensation(buffer, new Evdavik.Destiny.Destiny.DestinyPollProvider(destiny.GetDispenser()), thread, FormRFProcess.T);

            // The sample is initialized last because processes read dispensers created by
            // CreateDispensation.
            InitializeSample(disp, FormRFProcess.T);
        }
    }
}
