// Stand-in for fenvibex.TaskScheduler, the maker's wrapper of Windows Task Scheduler, which
// cannot be had here. Only the members the suite calls. Each task (name, program, parameters,
// account, schedule) is kept in a file (see Core.TaskFile); nothing runs the tasks.
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using fenvibex.TaskScheduler.Core;

namespace fenvibex.TaskScheduler
{
    /// <summary>The scheduled tasks of this machine.</summary>
    public class ScheduledTasks : IDisposable
    {
        /// <summary>The stored task of that name, or null.</summary>
        public Task OpenTask(string name)
        {
            TaskFile file = TaskFile.Read(name);
            return file == null ? null : new Task(file);
        }

        /// <summary>A new task; it is stored by Task.Save.</summary>
        public Task CreateTask(string name)
        {
            return new Task(new TaskFile { Name = name });
        }

        public bool DeleteTask(string name)
        {
            return TaskFile.Delete(name);
        }

        public void Dispose()
        {
        }
    }

    public class Task : IDisposable
    {
        public enum PropPages
        {
            Task,
            Schedule,
            Settings
        }

        private readonly TaskFile m_file;

        internal Task(TaskFile file)
        {
            m_file = file;
        }

        public string Name { get { return m_file.Name; } }
        public string ApplicationName { get { return m_file.ApplicationName; } set { m_file.ApplicationName = value; } }
        public string Parameters { get { return m_file.Parameters; } set { m_file.Parameters = value; } }
        public string Comment { get { return m_file.Comment; } set { m_file.Comment = value; } }
        public string WorkingDirectory { get { return m_file.WorkingDirectory; } set { m_file.WorkingDirectory = value; } }
        public TimeSpan MaxRunTime { get { return m_file.MaxRunTime; } set { m_file.MaxRunTime = value; } }
        public ProcessPriorityClass Priority { get { return m_file.Priority; } set { m_file.Priority = value; } }

        /// <summary>The next time the schedule fires after now; DateTime.MinValue when it never does.</summary>
        public DateTime NextRunTime { get { return m_file.NextRunTime(DateTime.Now); } }

        /// <summary>Only the account name is kept; the password is not stored.</summary>
        public void SetAccountInformation(string accountName, string password)
        {
            m_file.Account = accountName;
        }

        public void Save()
        {
            m_file.Write();
        }

        /// <summary>
        /// Shows the schedule of the task (start time and how often it repeats) for editing.
        /// False when the user cancels.
        /// </summary>
        public bool DisplayPropertySheet(PropPages page)
        {
            using (Form f = new Form { Text = Name, ClientSize = new Size(300, 110), FormBorderStyle = FormBorderStyle.FixedDialog, StartPosition = FormStartPosition.CenterScreen, MaximizeBox = false, MinimizeBox = false })
            {
                DateTimePicker start = new DateTimePicker { Name = "start", Location = new Point(12, 12), Width = 276, Format = DateTimePickerFormat.Custom, CustomFormat = "yyyy-MM-dd HH:mm", Value = m_file.Start == DateTime.MinValue ? DateTime.Now : m_file.Start };
                ComboBox repeat = new ComboBox { Name = "repeat", Location = new Point(12, 42), Width = 276, DropDownStyle = ComboBoxStyle.DropDownList, DataSource = Enum.GetValues(typeof(TaskFile.Repeat)) };
                Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(132, 76) };
                Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(213, 76) };
                f.Controls.AddRange(new Control[] { start, repeat, ok, cancel });
                f.AcceptButton = ok;
                f.CancelButton = cancel;
                f.Load += (s, e) => repeat.SelectedItem = m_file.Every;
                if (f.ShowDialog() != DialogResult.OK)
                    return false;
                m_file.Start = start.Value;
                m_file.Every = (TaskFile.Repeat)repeat.SelectedItem;
                return true;
            }
        }

        public void Dispose()
        {
        }
    }
}
