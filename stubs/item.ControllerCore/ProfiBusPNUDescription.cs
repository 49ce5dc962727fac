// Stands in for item.ControllerCore.ProfiBusPNUDescription: a parameter a telegram slot can carry.
namespace item.ControllerCore
{
    public class ProfiBusPNUDescription
    {
        public ProfiBusPNU PNU { get; set; }

        public int SubIndex { get; set; }

        public string DisplayName { get; set; }

        public bool IsReadOnly { get; set; }
    }
}
