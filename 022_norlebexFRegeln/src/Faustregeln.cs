/*
 * Holds the rule catalogue read from XML with root "faustregeln": goal rules, groups and
 * strategies. Analyse turns selected rule ids into the strategies that those rules' actions name.
 * It looks up each id with Ziel, splits the rule's action on spaces, and drops duplicate strategy
 * ids. It then sorts the ids with the default string comparer and resolves each one through
 * Strategie.
 */
namespace norlebex.FRegeln {
    using System;
    using System.Collections.Generic;
    using System.Xml.Serialization;
    
    [XmlRootAttribute("faustregeln")]
    public class Faustregeln {
        
        [XmlElementAttribute("regel")]
        public Regel[] regeln;
        
        [XmlElementAttribute("group")]
        public Group[] groups;
        
        [XmlElementAttribute("strategie")]
        public Strategie[] strategien;
        
        /// <summary>
        /// Linear search that returns the first rule with this id, or null when none matches.
        /// </summary>
        public Regel Ziel(int id) {
            foreach (Regel r in regeln) {
                if ((r.id == id)) {
                    return r;
                }
            }
            return null;
        }
        
        /// <summary>
        /// The match ignores case under the current culture, so "a1" finds a strategy with id "A1";
        /// returns the first match or null.
        /// </summary>
        public Strategie Strategie(string id) {
            foreach (Strategie t in strategien) {
                if ((string.Equals(t.id, id, StringComparison.CurrentCultureIgnoreCase) == true)) {
                    return t;
                }
            }
            return null;
        }
        
        public Strategie[] Analyse(int[] ziele) {
            List<string> strategies = new List<string>();
            if ((ziele != null)) {
                foreach (int z in ziele) {
                    Regel r = this.Ziel(z);
                    if ((r != null)) {
                        // Example: the action " s1  s2 " trims to "s1  s2" and splits into "s1",
                        // "" and "s2"; the empty piece from the double space is skipped by the
                        // next test.
                        string[] actions = r.action.Trim().Split(' ');
                        foreach (string a in actions) {
                            if ((((string.IsNullOrEmpty(a) == false) 
                                        && (strategies.Contains(a) == false)) 
                                        == true)) {
                                strategies.Add(a);
                            }
                        }
                    }
                }
            }
            strategies.Sort();
            // One slot per distinct id, since Count - 1 + 1 is Count; an id with no matching
            // strategy leaves a null entry, and no ids gives an empty array.
            Strategie[] strats = new Strategie[((strategies.Count - 1) + 1)];
            int i = 0;
            for (i = 0; (i <= (strategies.Count - 1)); i++) {
                strats[i] = this.Strategie(strategies[i]);
            }
            return strats;
        }
    }
}
