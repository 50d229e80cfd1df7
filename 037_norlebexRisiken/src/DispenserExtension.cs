/*
 * Registers an extension whose Voting member, under the key "Evdavik.Dispenser", is created
 * automatically; DispenserNode reads the member through that same key.
 */
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Services;



namespace norlebex.Risiken
{
    [Evdavik.Infrastructure.Attributes.Extension("Dispenser", "Zufallszahlen Einzelbetrachtung")]
    public class DispenserExtension : Extension
    {
        public DispenserExtension()
        {
            m_DisplayName = "Zufallszahlen Einzelbetrachtung";

            var desc = new MemberSpecification("Evdavik.Dispenser", typeof(Voting), "Voting");
            desc.AutoCreate = true;
            AddSpecification(desc);
        }

    }
}
