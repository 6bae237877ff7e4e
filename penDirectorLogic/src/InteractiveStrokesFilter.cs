/*
 * Builds fixed lookup tables once and answers whether a pen point on a page lands on one of a
 * small set of action entries. The constructor fills three tables: templates keyed by template id,
 * a map from a page's leading segment number to a template id, and a list of entries tied to an
 * address pattern. IsSynchroTrigger parses the address and scans the pattern list. Only when
 * nothing there matches does it cut the raw address at its first '.', parse that part as the
 * segment number, and ask the mapped template for the entry at the point. Nothing writes to the
 * tables after construction, so every caller reads the same data through Instance.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace penDirectorLogic
{    
    /// <summary>
    /// Maps a pen position on a page to the action button printed there. A list of address-pattern
    /// entries is checked first, then a template chosen by the page's segment number.
    /// </summary>
    public class InteractiveStrokesFilter
    {
        /// <summary>
        /// Built on first read of Instance. All tables are filled in the constructor and are never
        /// changed after it.
        /// </summary>
        private static InteractiveStrokesFilter _instance;
        /// <summary>
        /// Template id to Template. Each Template object is built once here and returned by
        /// reference for every segment that maps to it.
        /// </summary>
        private Dictionary<int, Template> _templates;
        /// <summary>
        /// The key is the number before the first '.' of a page address, and the value is a key in
        /// _templates. Many segments share one template; for example, 81 to 90 all go to 45.
        /// </summary>
        private Dictionary<int, int> _mappingsSegTempl;
        /// <summary>
        /// Scanned front to back by IsSynchroTrigger, which is the only member that reads it.
        /// </summary>
        private List<PidgetInfo> _specialPidgets;

        /// <summary>
        /// Every entry built in the constructor carries one of these seven ids, and no other id is
        /// used here. Each constant is shared by all templates and pattern entries, so changing a
        /// value changes what all of them report for that button.
        /// </summary>
        const short MagicBoxDonePidgetId = 288;
        const short SendPGCPageToPhoneId = 413;
        const short SendPGCBookToPhoneId = 414;
        const short SendPGCPageToPCId = 1057;
        const short SendPGCBookToPCId = 1058;
        const short SendPGCAllFormsToPhoneId = 1043;
        const short SendPGCAllFormsToPCId = 1059;

        /// <summary>
        /// Created lazily, so the first caller pays for building every table.
        /// </summary>
        public static InteractiveStrokesFilter Instance
        {
            get
            {
                // Later reads skip the constructor and return the same object, so all callers
                // share one set of tables.
                if (_instance == null)
                {
                    // The constructor is private, so this is the only place an instance is made.
                    _instance = new InteractiveStrokesFilter();
                }
                return _instance;
            }
        }

        /// <summary>
        /// Fills _templates first, then _mappingsSegTempl, then _specialPidgets. Nothing here
        /// checks the segment map's template ids against _templates, so a bad id shows up only when
        /// a page with that segment is looked up.
        /// </summary>
        private InteractiveStrokesFilter()
        {
            _templates = new Dictionary<int, Template>();
            // id and tempTemplate are reused for every block. Each block must set both before use,
            // or entries land in the previous template or its key is reused.
            int id;
            Template tempTemplate;
            // Each template lists its buttons with their ids and placements. One id can sit at two
            // places, e.g. 288 twice on template 45, and a hit on either returns the same id.
            id = 45;
            // The id given to Template and the key used at the end of the block come from the same
            // variable, so they agree as long as id is set once per block.
            tempTemplate = new Template(id);
            tempTemplate.AddPidget(new PidgetInfo(MagicBoxDonePidgetId, 1823, 56, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(MagicBoxDonePidgetId, 1823, 162, 27, 27));
            // SendPGCPageToPhoneId sits at three places in this template, so any of three points
            // yields that same id.
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1422, 1127, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1717, 56, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1929, 56, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1571, 978, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1717, 162, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1929, 155, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 1929, 254, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 2028, 56, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 1929, 360, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 2028, 155, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPhoneId, 2226, 56, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPhoneId, 2035, 254, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPCId, 2127, 155, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPCId, 2035, 360, 34, 34));
            // The indexer replaces a template already stored under this id without error. A block
            // that forgets to change id therefore silently overwrites the earlier template.
            _templates[id] = tempTemplate;

            // In template 46 each of the seven ids appears exactly twice, once ending in 34, 34
            // and once in 27, 27. Templates 47 and 73 keep this pairing.
            id = 46;
            tempTemplate = new Template(id);
            tempTemplate.AddPidget(new PidgetInfo(MagicBoxDonePidgetId, 2392, 56, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(MagicBoxDonePidgetId, 2279, 607, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 2180, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 2180, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 2286, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 2286, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 2392, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 2392, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 2498, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 2498, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPhoneId, 2597, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPhoneId, 2604, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPCId, 2696, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPCId, 2710, 402, 34, 34));
            _templates[id] = tempTemplate;


            // Templates 47 and 73 hold the same entries but are separate objects. An edit to one
            // has to be repeated in the other.
            id = 47;
            tempTemplate = new Template(id);
            // Each first number in template 47 is template 46's plus 2100; for example, 2392
            // becomes 4492 and 2180 becomes 4280. The other three numbers are unchanged.
            tempTemplate.AddPidget(new PidgetInfo(MagicBoxDonePidgetId, 4492, 56, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(MagicBoxDonePidgetId, 4379, 607, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 4280, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 4280, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 4386, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 4386, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 4492, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 4492, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 4598, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 4598, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPhoneId, 4697, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPhoneId, 4704, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPCId, 4796, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPCId, 4810, 402, 34, 34));
            _templates[id] = tempTemplate;


            // Because 73 is its own object, segments 154 to 161 get a Template instance separate
            // from the one used by segments 19, 189 and the others mapped to 47.
            id = 73;
            tempTemplate = new Template(id);
            tempTemplate.AddPidget(new PidgetInfo(MagicBoxDonePidgetId, 4492, 56, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(MagicBoxDonePidgetId, 4379, 607, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 4280, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 4280, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 4386, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 4386, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 4492, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 4492, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 4598, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 4598, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPhoneId, 4697, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPhoneId, 4704, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPCId, 4796, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPCId, 4810, 402, 34, 34));
            _templates[id] = tempTemplate;

            // Templates 75 to 79 copy template 45 entry for entry. A layout change to 45 has to be
            // repeated in each of them.
            id = 75;
            tempTemplate = new Template(id);
            tempTemplate.AddPidget(new PidgetInfo(MagicBoxDonePidgetId, 1823, 56, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(MagicBoxDonePidgetId, 1823, 162, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1422, 1127, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1717, 56, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1929, 56, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1571, 978, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1717, 162, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1929, 155, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 1929, 254, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 2028, 56, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 1929, 360, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 2028, 155, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPhoneId, 2226, 56, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPhoneId, 2035, 254, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPCId, 2127, 155, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPCId, 2035, 360, 34, 34));
            _templates[id] = tempTemplate;

            id = 76;
            tempTemplate = new Template(id);
            tempTemplate.AddPidget(new PidgetInfo(MagicBoxDonePidgetId, 1823, 56, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(MagicBoxDonePidgetId, 1823, 162, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1422, 1127, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1717, 56, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1929, 56, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1571, 978, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1717, 162, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1929, 155, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 1929, 254, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 2028, 56, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 1929, 360, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 2028, 155, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPhoneId, 2226, 56, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPhoneId, 2035, 254, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPCId, 2127, 155, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPCId, 2035, 360, 34, 34));
            _templates[id] = tempTemplate;

            id = 77;
            tempTemplate = new Template(id);
            tempTemplate.AddPidget(new PidgetInfo(MagicBoxDonePidgetId, 1823, 56, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(MagicBoxDonePidgetId, 1823, 162, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1422, 1127, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1717, 56, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1929, 56, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1571, 978, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1717, 162, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1929, 155, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 1929, 254, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 2028, 56, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 1929, 360, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 2028, 155, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPhoneId, 2226, 56, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPhoneId, 2035, 254, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPCId, 2127, 155, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPCId, 2035, 360, 34, 34));
            _templates[id] = tempTemplate;

            id = 78;
            tempTemplate = new Template(id);
            tempTemplate.AddPidget(new PidgetInfo(MagicBoxDonePidgetId, 1823, 56, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(MagicBoxDonePidgetId, 1823, 162, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1422, 1127, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1717, 56, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1929, 56, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1571, 978, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1717, 162, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1929, 155, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 1929, 254, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 2028, 56, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 1929, 360, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 2028, 155, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPhoneId, 2226, 56, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPhoneId, 2035, 254, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPCId, 2127, 155, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPCId, 2035, 360, 34, 34));
            _templates[id] = tempTemplate;

            id = 79;
            tempTemplate = new Template(id);
            tempTemplate.AddPidget(new PidgetInfo(MagicBoxDonePidgetId, 1823, 56, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(MagicBoxDonePidgetId, 1823, 162, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1422, 1127, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1717, 56, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1929, 56, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1571, 978, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1717, 162, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1929, 155, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 1929, 254, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 2028, 56, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 1929, 360, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 2028, 155, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPhoneId, 2226, 56, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPhoneId, 2035, 254, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPCId, 2127, 155, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCAllFormsToPCId, 2035, 360, 34, 34));
            _templates[id] = tempTemplate;

            // Templates 44, 48 and 49 have no MagicBoxDone or all-forms entries, so pages mapped
            // to them never return those ids.
            id = 44;
            tempTemplate = new Template(id);
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1422, 1127, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 1717, 56, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1571, 978, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 1717, 162, 34, 34));
            // Template 44 puts SendPGCPageToPCId at 1823, 56, 34, 34, the same values template 45
            // uses for MagicBoxDonePidgetId. The same point therefore returns a different id on a
            // page mapped to 44 than on one mapped to 45.
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 1823, 56, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 1823, 268, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 1823, 162, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 1823, 367, 27, 27));
            _templates[id] = tempTemplate;

            id = 48;
            tempTemplate = new Template(id);
            // Unlike template 46, both SendPGCPageToPhoneId entries here end in 34, 34, as do both
            // SendPGCBookToPhoneId entries. Only the PC entries at 508 use 27, 27.
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 2180, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 2180, 508, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 2286, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 2286, 508, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 2392, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 2392, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 2498, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 2498, 508, 27, 27));
            _templates[id] = tempTemplate;

            id = 49;
            // Template 49 has the same entries as 48 in the same order, but it is a distinct
            // object reached only through segment 15.
            tempTemplate = new Template(id);
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 2180, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPhoneId, 2180, 508, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 2286, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPhoneId, 2286, 508, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 2392, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCPageToPCId, 2392, 508, 27, 27));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 2498, 402, 34, 34));
            tempTemplate.AddPidget(new PidgetInfo(SendPGCBookToPCId, 2498, 508, 27, 27));
            _templates[id] = tempTemplate;

            // Segment number to template id. Every template id used here must be registered above,
            // or GetTemplateForPage throws KeyNotFoundException for that segment.
            _mappingsSegTempl = new Dictionary<int, int>();
            // Worked example: the address "85.3.1" is cut to "85", parsed to 85, and mapped to
            // template 45. No segment number appears in more than one call below, so the overwrite
            // order of AddTemplateMappings does not currently change any result.
            AddTemplateMappings(45, 21, 81, 82, 83, 84, 85, 86, 87, 88, 89, 90, 144, 145, 146, 147, 148, 149, 150, 151, 152, 153, 176, 177, 178, 179);
            AddTemplateMappings(46, 18, 91, 92, 93, 94, 95, 180, 181, 182, 183, 184, 185, 186);
            AddTemplateMappings(47, 19, 189, 190, 191, 288, 289, 290, 291, 292, 293, 294);
            AddTemplateMappings(73, 154, 155, 156, 157, 158, 159, 160, 161);
            AddTemplateMappings(75, 168);
            // Segment 169 maps to template 76. Any address that also matches the pattern entries
            // below is answered by those entries first whenever the point hits one of them.
            AddTemplateMappings(76, 169, 175);
            AddTemplateMappings(77, 170);
            AddTemplateMappings(78, 171);
            AddTemplateMappings(79, 172);
            AddTemplateMappings(44, 22);
            AddTemplateMappings(48, 14);
            AddTemplateMappings(49, 15);
            // Checked before any template. The placements equal template 45's, so a change to one
            // has to be made in both places.
            _specialPidgets = new List<PidgetInfo>();
            // All sixteen entries use one pattern string. Whether a page matches is left to
            // Address.IslogicallyEqual rather than decided by string comparison here.
            _specialPidgets.Add(new PidgetInfo("169.633.21.*", MagicBoxDonePidgetId, 1823, 56, 34, 34));
            _specialPidgets.Add(new PidgetInfo("169.633.21.*", MagicBoxDonePidgetId, 1823, 162, 27, 27));
            _specialPidgets.Add(new PidgetInfo("169.633.21.*", SendPGCPageToPhoneId, 1422, 1127, 34, 34));
            _specialPidgets.Add(new PidgetInfo("169.633.21.*", SendPGCPageToPhoneId, 1717, 56, 34, 34));
            _specialPidgets.Add(new PidgetInfo("169.633.21.*", SendPGCPageToPhoneId, 1929, 56, 27, 27));
            _specialPidgets.Add(new PidgetInfo("169.633.21.*", SendPGCBookToPhoneId, 1571, 978, 34, 34));
            _specialPidgets.Add(new PidgetInfo("169.633.21.*", SendPGCBookToPhoneId, 1717, 162, 34, 34));
            _specialPidgets.Add(new PidgetInfo("169.633.21.*", SendPGCBookToPhoneId, 1929, 155, 27, 27));
            _specialPidgets.Add(new PidgetInfo("169.633.21.*", SendPGCPageToPCId, 1929, 254, 34, 34));
            _specialPidgets.Add(new PidgetInfo("169.633.21.*", SendPGCPageToPCId, 2028, 56, 27, 27));
            _specialPidgets.Add(new PidgetInfo("169.633.21.*", SendPGCBookToPCId, 1929, 360, 34, 34));
            _specialPidgets.Add(new PidgetInfo("169.633.21.*", SendPGCBookToPCId, 2028, 155, 27, 27));
            _specialPidgets.Add(new PidgetInfo("169.633.21.*", SendPGCAllFormsToPhoneId, 2226, 56, 27, 27));
            _specialPidgets.Add(new PidgetInfo("169.633.21.*", SendPGCAllFormsToPhoneId, 2035, 254, 34, 34));
            _specialPidgets.Add(new PidgetInfo("169.633.21.*", SendPGCAllFormsToPCId, 2127, 155, 27, 27));
            // The list ends here, so an entry added after this line is tried only after all
            // sixteen.
            _specialPidgets.Add(new PidgetInfo("169.633.21.*", SendPGCAllFormsToPCId, 2035, 360, 34, 34));
                    
        }

        /// <summary>
        /// Later calls overwrite earlier ones, so a segment given to two templates keeps the last
        /// one. An empty segment list adds nothing.
        /// </summary>
        private void AddTemplateMappings(int teplateId, params int[] segments)
        {
            // The indexer assignment is used instead of Add, so a repeated segment replaces its
            // template rather than throwing ArgumentException.
            for(int i=0;i<segments.Length;i++)
            {
                // The segment is the key and teplateId the value, which is how GetTemplateForPage
                // reads the map.
                _mappingsSegTempl[segments[i]] = teplateId;
            }
        }


        /// <summary>
        /// Returns null when the leading part does not parse as an int or the number is not a
        /// mapped segment. A null page throws NullReferenceException at the Substring call, because
        /// page is dereferenced before any check.
        /// </summary>
        private Template GetTemplateForPage(string page)
        {
            // An address with no '.' makes Substring throw here, because this call sits outside
            // the try below.
            string segId = page.Substring(0, page.IndexOf('.'));
            // This starting value only satisfies definite assignment. It is either replaced by the
            // parse result or never read, because the catch returns.
            int id = 0;
            // With its default styles, int.Parse accepts a leading sign and surrounding spaces. So
            // "-3.1" gives -3, which is unmapped and yields null, and " 21.1" gives 21, which maps
            // to 45. ".5" gives an empty string and a FormatException. Too many digits, as in
            // "99999999999.1", raise OverflowException.
            try
            {
                // Format and overflow errors from int.Parse are swallowed and treated as "no
                // template".
                id = int.Parse(segId);
            }
            catch (Exception)
            {
                // Catching Exception covers format and overflow failures alike, so the caller
                // cannot tell an unreadable address from an unmapped one.
                return null;
            }
            if (_mappingsSegTempl.Keys.Contains(id))
            {
                // This takes two lookups: segment to template id, then template id to the shared
                // Template. For example, segment 175 gives 76, and the template stored under 76 is
                // returned.
                return _templates[_mappingsSegTempl[id]];
            }
            // Reached for parsed numbers that are not keys; for example, 20 lies between 19 and 21
            // but appears in no mapping call.
            return null;
        }

        /// <summary>
        /// Returns null when no pattern entry matches and the page's segment maps to no template.
        /// Otherwise the first matching pattern entry or the template's GetPidget decides.
        /// </summary>
        internal PidgetInfo? IsSynchroTrigger(string pageAddress, int x, int y)
        {
            // Parsed once, so every pattern entry compares against the same value.
            PageAddress pAddress = new PageAddress(pageAddress);
            // Each call walks the list until it finds a hit. A miss therefore costs sixteen
            // address and coordinate checks before the template path runs.
            foreach (PidgetInfo info in _specialPidgets)
            {
                // The first hit is returned, so list order decides between overlapping entries,
                // and a matching pattern overrides any template for that page.
                if (info.Address.IslogicallyEqual(pAddress) && info.IsCoordInsidePidget(x, y))
                {
                    // The stored entry is returned, so the result carries the same id and
                    // placement values as the list entry.
                    return info;
                }
            }
            // Reached only when no pattern entry matched. This lookup works on the raw string, not
            // on the parsed address.
            Template templ = GetTemplateForPage(pageAddress);

            // Null here covers both an unparsable leading segment and one that maps to no
            // template.
            if (templ == null)
            {
                return null;
            }
            // Whatever GetPidget returns for this point, including its answer for a point on no
            // entry, is passed back unchanged.
            return templ.GetPidget(x, y);
        }

        
    }
}
