// Part of the Task Scheduler stand-in (see ScheduledTasks.cs): one task kept as an XML file in
// the user's application data folder.
using System;
using System.Diagnostics;
using System.IO;
using System.Xml.Serialization;

namespace fenvibex.TaskScheduler.Core
{
    /// <summary>
    /// Saves and loads one task with XmlSerializer, keeping MaxRunTime as ticks, in a file named
    /// after the task with invalid file-name characters replaced by underscores. NextRunTime adds n
    /// days, weeks or months to Start, always counting from Start itself, until the result is later
    /// than now.
    /// </summary>
    public class TaskFile
    {
        public enum Repeat
        {
            Never,
            Once,
            Daily,
            Weekly,
            Monthly
        }

        public string Name;
        public string ApplicationName;
        public string Parameters;
        public string Comment;
        public string WorkingDirectory;
        public string Account;
        [XmlIgnore] public TimeSpan MaxRunTime;
        public long MaxRunTimeTicks { get { return MaxRunTime.Ticks; } set { MaxRunTime = new TimeSpan(value); } }
        public ProcessPriorityClass Priority = ProcessPriorityClass.Normal;
        public DateTime Start;
        public Repeat Every;

        public static string Folder
        {
            get { return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "fenvibex.TaskScheduler"); }
        }

        private static string pathOf(string name)
        {
            foreach (char c in Path.GetInvalidFileNameChars())
                name = name.Replace(c, '_');
            return Path.Combine(Folder, name + ".task.xml");
        }

        public static TaskFile Read(string name)
        {
            string path = pathOf(name);
            if (!File.Exists(path))
                return null;
            using (FileStream fs = File.OpenRead(path))
                return (TaskFile)new XmlSerializer(typeof(TaskFile)).Deserialize(fs);
        }

        public static bool Delete(string name)
        {
            string path = pathOf(name);
            if (!File.Exists(path))
                return false;
            File.Delete(path);
            return true;
        }

        public void Write()
        {
            Directory.CreateDirectory(Folder);
            using (FileStream fs = File.Create(pathOf(Name)))
                new XmlSerializer(typeof(TaskFile)).Serialize(fs, this);
        }

        /// <summary>The first time the schedule fires after now, or DateTime.MinValue.</summary>
        public DateTime NextRunTime(DateTime now)
        {
            if (Every == Repeat.Never || Start == DateTime.MinValue)
                return DateTime.MinValue;
            if (Every == Repeat.Once)
                return Start > now ? Start : DateTime.MinValue;
            DateTime next = Start;
            for (int n = 1; next <= now; n++)
            {
                next = Every == Repeat.Daily ? Start.AddDays(n) : Every == Repeat.Weekly ? Start.AddDays(7 * n) : Start.AddMonths(n);
            }
            return next;
        }
    }
}
