/*
 * Defines the tool record that is serialized to XML and the hours-minutes-seconds duration it uses
 * for programmed life and work time. ToolLife normalizes its constructor arguments into hours,
 * minutes under 60 and seconds under 60. It compares durations by total seconds with == and !=,
 * and adds or subtracts them through TimeSpan. ToolInformationItem carries the XML-mapped fields
 * of one tool, builds its long ID from the current time and a random number, and keeps a list of
 * IDs of matching tools. Its == and != treat two tools as equal when name and material match
 * case-insensitively, which is the test the list class uses to find twins.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace ToolAdministrator
{
    [XmlType("ToolLife")]
    public class ToolLife
    {

        private int m_iSeconds;
        private int m_iMinutes;
        private int m_iHours;

        [XmlElement("Seconds")]
        public int Seconds
        {
            get { return m_iSeconds; }
            // Splits the value and carries whole hours and minutes into the existing fields
            // instead of replacing them: on 2h 10m 0s, setting Seconds to 3725 adds 1 hour and 2
            // minutes, giving 3h 12m 5s.
            set 
            {
                int seconds = value;

                m_iHours += seconds / 3600;

                seconds = seconds % 3600;

                m_iMinutes += seconds / 60;

                seconds = seconds % 60;

                m_iSeconds = seconds;
            }
        }
        [XmlElement("Minutes")]
        public int Minutes
        {
            get { return m_iMinutes; }
            // Carries whole hours into Hours the same way: setting 135 on a value holding 1 hour
            // gives 3h 15m, with seconds untouched.
            set
            {
                int minutes = value;

                m_iHours += minutes / 60;

                minutes = minutes % 60;

                m_iMinutes = minutes;
            }
        }
        [XmlElement("Hours")]
        public int Hours
        {
            get { return m_iHours; }
            // Assigns directly, so any hours carried in by an earlier Seconds or Minutes
            // assignment are overwritten.
            set { m_iHours = value; }
        }

        public int TotalSeconds
        {
            // Example: 1h 30m 45s gives 3600 + 1800 + 45 = 5445.
            get { return m_iHours * 3600 + m_iMinutes * 60 + m_iSeconds; }
        }

        public int TotalMinutes
        {
            // Integer division drops leftover seconds, so the same 1h 30m 45s gives 90 minutes
            // here and 1 from TotalHours below.
            get { return m_iHours * 60 + m_iMinutes + m_iSeconds / 60; }
        }

        public int TotalHours
        {
            get { return m_iHours + m_iMinutes / 60 + m_iSeconds / 3600; } 
        }

        //Constructors
        public ToolLife()
        {
            m_iHours = 0;
            m_iMinutes = 0;
            m_iSeconds = 0;
        }

        public ToolLife(int Seconds)
        {
            // Normalizes a plain seconds count: 3725 becomes 1h 2m 5s.
            int sec = Seconds;

            //Hours
            m_iHours = sec / 3600;

            sec = sec % 3600;

            //Minutes
            m_iMinutes = sec / 60;

            sec = sec % 60;

            //Seconds
            m_iSeconds = sec;
        }

        public ToolLife(int Seconds, int Minutes)
        {
            // Folds minutes into seconds first, so (30, 125) becomes 7530 seconds, stored as 2h 5m
            // 30s.
            int sec = Minutes * 60 + Seconds;

            //Hours
            m_iHours = sec / 3600;

            sec = sec % 3600;

            //Minutes
            m_iMinutes = sec / 60;

            sec = sec % 60;

            //Seconds
            m_iSeconds = sec;
        }

        public ToolLife(int Seconds, int Minutes, int Hours)
        {
            // Same normalization including hours: (0, 90, 1) gives 9000 seconds and is stored as
            // 2h 30m 0s.
            int sec = Hours * 3600 + Minutes * 60 + Seconds;

            //Hours
            m_iHours = sec / 3600;

            sec = sec % 3600;

            //Minutes
            m_iMinutes = sec / 60;

            sec = sec % 60;

            //Seconds
            m_iSeconds = sec;
        }

        public override bool Equals(object obj)
        {
            // If parameter is not a ToolLife return false.
            if (!(obj is ToolLife)) 
            {
                return false;
            }

            // Unlike ==, this falls back to object identity, so two ToolLife instances with the
            // same duration are not Equals. GetHashCode below is identity-based to match.
            return base.Equals(obj);
        }

        public bool Equals(ToolLife p)
        {
            return base.Equals(p);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }       

        //compare times
        public static bool operator !=(ToolLife toolLifeA, ToolLife toolLifeB)
        {
            // The object casts make these reference comparisons, which keeps the null checks from
            // calling this operator recursively. The same instance or two nulls are equal; a
            // single null is not.
            if ((object)toolLifeA == (object)toolLifeB) return false;
            else if (((object)toolLifeA == null) || ((object)toolLifeB == null)) return true;

            // Durations are compared by TotalSeconds, not field by field.
            if (toolLifeA.TotalSeconds != toolLifeB.TotalSeconds)
                return true;
            else
                return false;
        }

        //compare times
        public static bool operator ==(ToolLife toolLifeA, ToolLife toolLifeB)
        {
            if ((object)toolLifeA == (object)toolLifeB) return true;
            else if (((object)toolLifeA == null) || ((object)toolLifeB == null)) return false;

            if (toolLifeA.TotalSeconds == toolLifeB.TotalSeconds)
                return true;
            else
                return false;
        }

        //Add two times
        public static ToolLife operator +(ToolLife toolLifeA, ToolLife toolLifeB)
        {

            //C# has limitation if the hour is > 23
            //So use TimeSpan (wants to use DateTime but C# doesn't propose DateTime.Time)
            System.TimeSpan ts1 = new System.TimeSpan(toolLifeA.Hours, toolLifeA.Minutes, toolLifeA.Seconds);
            System.TimeSpan ts2 = new System.TimeSpan(toolLifeB.Hours, toolLifeB.Minutes, toolLifeB.Seconds);

            ts1 = ts1.Add(ts2);

            // TotalHours keeps hours past 23 that TimeSpan.Hours would wrap into days: 20h 0m 0s
            // plus 5h 30m 0s gives TotalHours 25.5, cast to 25, with Minutes 30, so the result is
            // 25h 30m 0s.
            return new ToolLife(ts1.Seconds, ts1.Minutes, (int)ts1.TotalHours);
        }

        //Subtract two times
        public static ToolLife operator -(ToolLife toolLifeA, ToolLife toolLifeB)
        {
            //C# has limitation if the hour is > 23
            //So use TimeSpan
            System.TimeSpan ts1 = new System.TimeSpan(toolLifeA.Hours, toolLifeA.Minutes, toolLifeA.Seconds);
            System.TimeSpan ts2 = new System.TimeSpan(toolLifeB.Hours, toolLifeB.Minutes, toolLifeB.Seconds);

            ts1 = ts1.Subtract(ts2);

            // Built the same way as the sum, from TotalHours rather than the wrapped Hours
            // component.
            return new ToolLife(ts1.Seconds, ts1.Minutes, (int)ts1.TotalHours);
        }

        //Convert ToolLife to string
        public override string ToString()
        {
            // Only the hour count is written, so 3h 59m 59s prints as 3.
            return String.Format("{0}", Hours);
        }

    }

    [XmlType("Tool")]
    public class ToolInformationItem
    {

        private long m_lUniqueID;
        private int m_iPosition;

        private Boolean m_bPrimary;

        private ToolLife m_ltProgrammedLife;

        private String m_sMaterial;
        private String m_sName;
        private Double m_dDiameter;

        private ToolLife m_ltWorkTime;

        private Boolean m_bNew;
        private Boolean m_bChanged;

        /// <summary>
        /// IDs of other tools recorded as the same tool. The parameterless constructor creates it
        /// empty, and the other constructors copy the list rather than sharing it.
        /// </summary>
        private List<long> m_sameToolIDsInFile;
                
        [XmlAttribute("ID")]
        public long ID
        {
            get { return m_lUniqueID; }
            set { m_lUniqueID = value; }
        }

        [XmlElement("Position")]
        public int Position
        {
            get { return m_iPosition; }
            set { m_iPosition = value; }
        }

        [XmlElement("Primary")]
        public Boolean isPrimary
        {
            get { return m_bPrimary; }
            set { m_bPrimary = value; }
        }

        [XmlElement("Material")]
        public String Material
        {
            get { return m_sMaterial; }
            set { m_sMaterial = value; }
        }

        [XmlElement("Name")]
        public String Name
        {
            get { return m_sName; }
            set { m_sName = value; }
        }

        [XmlElement("Diameter")]
        public Double Diameter
        {
            get { return m_dDiameter; }
            set { m_dDiameter = value; }
        }

        [XmlElement("New")]
        public Boolean New
        {
            get { return m_bNew; }
            set { m_bNew = value; }
        }

        [XmlElement("ChangedTool")]
        public Boolean IsChanged
        {
            get { return m_bChanged; }
            set { m_bChanged = value; }
        }

        [XmlElement("ProgrammedLife")]
        public ToolLife ProgrammedLife
        {
            get { return m_ltProgrammedLife; }
            set { m_ltProgrammedLife = value; }
        }

        [XmlElement("WorkTime")]
        public ToolLife WorkTime
        {
            get { return m_ltWorkTime; }
            set { m_ltWorkTime = value; }
        }
        
        [XmlArray("SameToolIDs")]
        [XmlArrayItem("ID")]
        public List<long> SameToolIDs
        {
            get { return m_sameToolIDsInFile; }
            set { m_sameToolIDsInFile = value; }
        }

        public void AddSameToolID(long in_toolID)
        {
            m_sameToolIDsInFile.Add(in_toolID);
        }

        public List<long> GetSameToolID()
        {
            // Returns the live list, so changes the caller makes show up in this item.
            return m_sameToolIDsInFile;
        }

        public long GetSameToolID(int in_index)
        {
            return m_sameToolIDsInFile[in_index];
        }

        public Boolean RemoveSameToolID(int in_index)
        {
            // Only the upper bound is checked; an index below zero reaches List.RemoveAt, which
            // throws ArgumentOutOfRangeException.
            if (in_index < m_sameToolIDsInFile.Count)
            {
                m_sameToolIDsInFile.RemoveAt(in_index);
                return true;
            }
            return false;
        }

        public int GetSameToolIDCount()
        {
            return m_sameToolIDsInFile.Count;
        }



        /// <summary>
        /// Use the current date and a random number to create a Unique ID for this tool
        /// </summary>
        /// <returns> Unique ID for each Tool </returns>
        private long CreateUniqueID()
        {
            //Random create
            string sRandVal = new Random().Next(999999).ToString("D6");

            //date Year, Month, Day, Second, Minute, Hour
            string sDate = DateTime.Now.ToString("yyMMddssmmH");

            // The date part is ten digits plus one or two for the hour, followed by six random
            // digits, so the number has 17 or 18 digits and fits in a long.
            return Convert.ToInt64(String.Format("{0}{1}", sDate, sRandVal));
        }

        //Construtor
        public ToolInformationItem()
        {
            // Each new item gets a fresh ID and position -1 until a caller assigns a real
            // position; both ToolLife values start at zero.
            m_lUniqueID = CreateUniqueID();
            this.Position = -1;

            m_ltProgrammedLife = new ToolLife();
            m_bPrimary = false;

            m_sMaterial = "";
            m_sName = "";
            m_dDiameter = 0;

            m_bNew = false;
            m_bChanged = false;
            m_ltWorkTime = new ToolLife();

            m_sameToolIDsInFile = new List<long>();
        }

        //Construtor
        public ToolInformationItem(ToolInformationItem inToolInfo)
        {
            // Keeps the source's ID and position. Both ToolLife objects are shared with the
            // source, while the same-tool ID list is copied.
            m_lUniqueID = inToolInfo.m_lUniqueID;

            this.Position = inToolInfo.Position;

            m_ltProgrammedLife = inToolInfo.m_ltProgrammedLife;
            m_ltWorkTime = inToolInfo.m_ltWorkTime;

            m_bPrimary = inToolInfo.m_bPrimary;

            m_sMaterial = inToolInfo.m_sMaterial;
            m_sName = inToolInfo.m_sName;
            m_dDiameter = inToolInfo.m_dDiameter;

            m_bNew = inToolInfo.m_bNew;
            m_bChanged = inToolInfo.m_bChanged;

            m_sameToolIDsInFile = new List<long>(inToolInfo.m_sameToolIDsInFile);
        }
        //Construtor
        public ToolInformationItem(int inPos, ToolLife inToolLife, Boolean inPrimaryTool, String inMaterial, String inName, Double inDiameter, Boolean inNewTool, Boolean inChangedTool, ToolLife inWorkTime, List<long> in_sameToolIDsInFile)
        {
            // Creates a new ID rather than taking one from the caller. The ToolLife arguments are
            // stored as given, and the ID list is copied, so in_sameToolIDsInFile must not be null
            // or the List constructor throws.
            m_lUniqueID = CreateUniqueID();
            this.Position = inPos;

            m_ltProgrammedLife = inToolLife;
            m_ltWorkTime = inWorkTime;

            m_sName = inName;
            m_dDiameter = inDiameter;

            m_bNew = inNewTool;
            m_sMaterial = inMaterial;

            m_bPrimary = inPrimaryTool;
            m_bChanged = inChangedTool;

            m_sameToolIDsInFile = new List<long>(in_sameToolIDsInFile);
        }

        public ToolInformationItem CopyInformations()
        {
            // Goes through the parameterized constructor, so unlike the copy constructor the
            // result gets a new ID. It shares both ToolLife objects and gets its own copy of the
            // ID list.
            return new ToolInformationItem(this.Position, this.m_ltProgrammedLife, this.m_bPrimary, this.m_sMaterial, this.m_sName, this.m_dDiameter, this.m_bNew, this.m_bChanged, this.m_ltWorkTime, this.m_sameToolIDsInFile);
        }

        public override bool Equals(object obj)
        {
            // If parameter is null return false.
            ToolInformationItem p = obj as ToolInformationItem;
            if ((object)p == null)
            {
                return false;
            }

            // base.Equals is reference equality, so this is true only when obj is this same
            // instance, and the name, material and position checks that follow then hold too.
            return base.Equals(obj) && (this == p && this.Position == p.Position);
        }

        public bool Equals(ToolInformationItem p)
        {
            return base.Equals(p) && (this == p && this.Position == p.Position);
        }

        public override int GetHashCode()
        {
            // Truncates the 64-bit ID to 32 bits. Items equal under == can still hash differently,
            // since == ignores the ID.
            return (int)this.m_lUniqueID;
        }

        //compare Tools
        public static bool operator !=(ToolInformationItem toolInfoA, ToolInformationItem toolInfoB)
        {
            // As in ToolLife, the object casts keep the null checks from calling this operator
            // recursively.
            if ((object)toolInfoA == (object)toolInfoB) return false;
            else if (((object)toolInfoA == null) || ((object)toolInfoB == null)) return true;
            //compare name and material  ---  don't the diameter because it may differ a lot
            if (String.Compare(toolInfoA.m_sName, toolInfoB.m_sName, true) == 0 &&
                String.Compare(toolInfoA.m_sMaterial, toolInfoB.m_sMaterial, true) == 0)
                return false;
            else
                return true;
        }
        
        //compare Tools
        public static bool operator ==(ToolInformationItem toolInfoA, ToolInformationItem toolInfoB)
        {
            // Two tools match when name and material are equal ignoring case; ID, position,
            // diameter, lives and flags play no part. This is the twin test used by the list.
            if ((object)toolInfoA == (object)toolInfoB) return true;
            else if (((object)toolInfoA == null) || ((object)toolInfoB == null)) return false;
            //compare name and material  ---  don't the diameter because it may differ a lot
            if (String.Compare(toolInfoA.m_sName, toolInfoB.m_sName, true) == 0 &&
                String.Compare(toolInfoA.m_sMaterial, toolInfoB.m_sMaterial, true) == 0)
                return true;
            else
                return false;
        }

    }
}
