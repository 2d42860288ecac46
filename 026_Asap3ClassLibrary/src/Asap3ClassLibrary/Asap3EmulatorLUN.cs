/*
 * Holds one identifier string, fixed at construction and read through Id; null is stored as given.
 */
using Asap3Messages;

namespace Asap3ClassLibrary
{
    public class Asap3EmulatorLUN
    {
        private readonly string id;
        public Asap3EmulatorLUN(string _id)
        {
            this.id = _id;
        }

        public string Id
        {
            get => this.id;
        }
    }
}
