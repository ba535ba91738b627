/*
 * Queues actions from any thread through BeginInvoke. ExecuteTasks copies and clears the queue
 * under the lock, then runs the copies outside it. Actions queued while they run wait for the next
 * call.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Motor2D
{
	public class Invoker
	{
		internal static List<Action> tasks = new List<Action>();
		public static void BeginInvoke(Action del)
		{
            lock(tasks)
            {
                tasks.Add(del);
            }
		}

		internal static void ExecuteTasks(){
			if (tasks.Count == 0) return;
			Action[] tasksArray;
			lock (tasks) {
				tasksArray = tasks.ToArray ();
				tasks.Clear ();
			}
			for(var i = 0; i < tasksArray.Length; i++)
				tasksArray [i].Invoke (); // copy for threading
		}
	}

}
