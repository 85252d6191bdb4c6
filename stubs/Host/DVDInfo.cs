// Part of the stand-in host (see Program.cs): one profile, answered from its <DVD> element.
using System.Linq;
using System.Xml;
using Invelos.DVDProfilerPlugin;

namespace Host
{
    public class DVDInfo : IDVDInfo
    {
        private readonly XmlElement mDVD;

        public DVDInfo(XmlElement dvd)
        {
            mDVD = dvd;
        }

        private string Value(string name)
        {
            return mDVD.SelectSingleNode(name)?.InnerText ?? "";
        }

        private XmlElement[] Persons(string path)
        {
            return mDVD.SelectNodes(path).Cast<XmlElement>().ToArray();
        }

        private static void Name(XmlElement person, out string FirstName, out string MiddleName, out string LastName, out int BirthYear)
        {
            FirstName = person.GetAttribute("FirstName");
            MiddleName = person.GetAttribute("MiddleName");
            LastName = person.GetAttribute("LastName");
            int.TryParse(person.GetAttribute("BirthYear"), out BirthYear);
        }

        /// <summary>"First Middle Last" of each cast (or crew) member, in the order of their indexes.</summary>
        public string[] Names(bool cast) => Persons(cast ? "Actors/Actor" : "Credits/Credit").Select(person =>
        {
            Name(person, out string first, out string middle, out string last, out int _);
            return string.Join(" ", new[] { first, middle, last }.Where(n => n != ""));
        }).ToArray();

        public string GetXML(bool IncludeAll) => mDVD.OuterXml;
        public string GetProfileID() => Value("ID");
        public string GetTitle() => Value("Title");
        public string GetOriginalTitle() => Value("OriginalTitle");
        public int GetProductionYear() => int.TryParse(Value("ProductionYear"), out int year) ? year : 0;
        public int GetCastCount() => Persons("Actors/Actor").Length;
        public int GetCrewCount() => Persons("Credits/Credit").Length;

        public void GetCastByIndex(int Index, out string FirstName, out string MiddleName, out string LastName, out int BirthYear,
                                   out string Role, out string CreditedAs, out bool Voice, out bool Uncredited, out bool Puppeteer)
        {
            XmlElement actor = Persons("Actors/Actor")[Index];
            Name(actor, out FirstName, out MiddleName, out LastName, out BirthYear);
            Role = actor.GetAttribute("Role");
            CreditedAs = actor.GetAttribute("CreditedAs");
            Voice = actor.GetAttribute("Voice") == "true";
            Uncredited = actor.GetAttribute("Uncredited") == "true";
            Puppeteer = actor.GetAttribute("Puppeteer") == "true";
        }

        /// <summary>The file names credit types, not their numbers: CreditType and CreditSubtype are 0.</summary>
        public void GetCrewByIndex(int Index, out string FirstName, out string MiddleName, out string LastName, out int BirthYear,
                                   out int CreditType, out int CreditSubtype, out string CreditedAs)
        {
            XmlElement credit = Persons("Credits/Credit")[Index];
            Name(credit, out FirstName, out MiddleName, out LastName, out BirthYear);
            CreditType = 0;
            CreditSubtype = 0;
            CreditedAs = credit.GetAttribute("CreditedAs");
        }
    }
}
