/*
 * Fans job notifications out to several IJobVisual receivers, so one composite can be passed
 * wherever a single IJobVisual is expected. Each call is forwarded to the nested receivers in the
 * order they were added. Progress always reports true to the caller. An interrupt returns the last
 * answer that is not NotApplicable.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using penDirectorLogic;

namespace penDirector
{
    class JobVisualList : IJobVisual
    {
        List<IJobVisual> _nestedVisualizators;

        public JobVisualList()
        {
            this._nestedVisualizators = new List<IJobVisual>();
        }

        /// <summary>
        /// Unlike AddNewItem, this constructor keeps duplicates in items, so a repeated receiver is
        /// notified once per copy.
        /// </summary>
        public JobVisualList(params IJobVisual[] items)
        {
            this._nestedVisualizators = new List<IJobVisual>();
            this._nestedVisualizators.AddRange(items);
        }

        /// <summary>
        /// A receiver already in the list (by Equals) is not added again, so it gets each event
        /// only once.
        /// </summary>
        public void AddNewItem(IJobVisual newDelegate)
        {
            if (!this._nestedVisualizators.Contains(newDelegate))
            {
                this._nestedVisualizators.Add(newDelegate);
            }
        }

        public void JobStarted(string penSerial)
        {
            foreach (IJobVisual tempNestedObject in _nestedVisualizators)
            {
                tempNestedObject.JobStarted(penSerial);
            }
        }

        /// <summary>
        /// Nested return values are discarded, so a false from any receiver never reaches the
        /// caller.
        /// </summary>
        public bool JobProgressing(int percents, object stateInfoObject)
        {
            foreach (IJobVisual tempNestedObject in _nestedVisualizators)
            {
                tempNestedObject.JobProgressing(percents, stateInfoObject);
            }

            return true;
        }

        public InterupResult JobInterrupt(InterruptReason reason, object failingObject)
        {
            // Example: with answers NotApplicable, X, Y the result is Y; with an empty list or
            // only NotApplicable answers it stays NotApplicable.
            InterupResult returnValue = InterupResult.NotApplicable;
            foreach (IJobVisual tempNestedObject in _nestedVisualizators)
            {
                InterupResult tempNestedReulet = tempNestedObject.JobInterrupt(reason, failingObject);
                if (tempNestedReulet != InterupResult.NotApplicable)
                {
                    returnValue = tempNestedReulet;
                }
            }

            // return value if one have info
            return returnValue;
        }

        public void JobCompleted(ITransaction transactionReport)
        {
            foreach (IJobVisual tempNestedObject in _nestedVisualizators)
            {
                tempNestedObject.JobCompleted(transactionReport);
            }
        }
    }
}
