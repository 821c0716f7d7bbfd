using System;
using System.Threading;

namespace TelbebexUtilityCenter.Managers.Wrappers
{
    /// <summary>When a scheduled job runs besides its schedule.</summary>
    public enum ExecuteType
    {
        /// <summary>Also once as soon as the schedule starts.</summary>
        ExecuteFirstTime,
    }

    public interface ISchedulesManager
    {
        void StartThread(int checkInterval, bool isBackground);
        void StopThread();
    }

    /// <summary>
    /// Runs a server's jobs on a thread of their own: the first job on the server's get-data
    /// schedule (StartTypeGetData with GetDataInterval, OnlyTimeToGetData or TimeToGetData), the
    /// second on its send-data schedule. None never runs a job, RegularTime runs it every interval
    /// (minutes), OnlyTime once a day at the time given, PartTime every period of the time of day
    /// given (02:30 = every two and a half hours).
    /// </summary>
    public class SchedulesManager : ISchedulesManager
    {
        private readonly DeviceServer server;
        private readonly (Action<object> Job, ExecuteType Type)[] jobs;
        private readonly DateTime[] lastRun;
        private Thread thread;
        private volatile bool running;

        public SchedulesManager(DeviceServer server, params (Action<object> Job, ExecuteType Type)[] jobs)
        {
            this.server = server;
            this.jobs = jobs;
            lastRun = new DateTime[jobs.Length];
        }

        public void StartThread(int checkInterval, bool isBackground)
        {
            StopThread();
            running = true;
            thread = new Thread(() =>
            {
                for (int i = 0; i < jobs.Length; i++)
                    if (jobs[i].Type == ExecuteType.ExecuteFirstTime && Schedule(i).Type != StartTypes.None) Run(i);
                while (running)
                {
                    Thread.Sleep(checkInterval);
                    for (int i = 0; i < jobs.Length && running; i++)
                        if (IsDue(i, DateTime.Now)) Run(i);
                }
            }) { IsBackground = isBackground };
            thread.Start();
        }

        public void StopThread()
        {
            running = false;
            if (thread != null && thread != Thread.CurrentThread) thread.Join();
            thread = null;
        }

        private (StartTypes Type, int Interval, DateTime OnlyTime, DateTime Time) Schedule(int job)
        {
            return job == 0
                ? (server.StartTypeGetData, server.GetDataInterval, server.OnlyTimeToGetData, server.TimeToGetData)
                : (server.StartTypeSendData, server.SendDataInterval, server.OnlyTimeToSendData, server.TimeToSendData);
        }

        private bool IsDue(int job, DateTime now)
        {
            var schedule = Schedule(job);
            switch (schedule.Type)
            {
                case StartTypes.RegularTime:
                    return now - lastRun[job] >= TimeSpan.FromMinutes(schedule.Interval);
                case StartTypes.OnlyTime:
                    return lastRun[job].Date < now.Date && now.TimeOfDay >= schedule.OnlyTime.TimeOfDay;
                case StartTypes.PartTime:
                    return schedule.Time.TimeOfDay > TimeSpan.Zero && now - lastRun[job] >= schedule.Time.TimeOfDay;
                default:
                    return false;
            }
        }

        private void Run(int job)
        {
            lastRun[job] = DateTime.Now;
            try
            {
                jobs[job].Job(server);
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(server, ex);
            }
        }
    }
}
