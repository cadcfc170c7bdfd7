using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects
	{
	/// <summary>
	/// Variation of the WaveProcessing status without asynch.
	/// </summary>
	public struct WaveException
		{
		private String m_exceptionMessage;
		private Boolean m_exceptionOccur;

		/// <summary>
		/// An exception is normally flagged by passing occur as true; the message is optional.
		/// </summary>
		public WaveException(Boolean occur, String message)
			{
			m_exceptionOccur = occur;
			m_exceptionMessage = message;
			}
		/// <summary>
		/// Gets a value indicating whether this <see cref="WaveProcessingStatus"/> has been called
		/// </summary>
		public Boolean HaveThrow
			{
			get { return m_exceptionOccur; }
			}

		/// <summary>
		/// Message returns an empty string instead of null, so callers can display it without a
		/// check.
		/// </summary>
		public String Message
			{
			get { return m_exceptionMessage == null ? String.Empty : m_exceptionMessage; }
			}
		}

	/// <summary>
	/// Contains information about the Work finished by the DependencyManager
	/// </summary>
	public struct WaveProcessingStatus
		{
		private RuleProcessingStatus m_status;
		private Boolean m_queueEmpty;
		private WaveException m_exception;

		/// <summary>
		/// Initializes a new instance of the <see cref="WaveProcessingStatus"/> struct.
		/// </summary>
		/// <param name="status">The status.</param>
		/// <param name="queueEmpty">if set to <c>true</c> [queue empty].</param>
		public WaveProcessingStatus(RuleProcessingStatus status, Boolean queueEmpty)
			{
			// Without an explicit exception, the status records that none occurred.
			m_status = status;
			m_queueEmpty = queueEmpty;
			// A default-constructed WaveProcessingStatus skips this step. Its exception has
			// HaveThrow false and an empty Message, which reads the same.
			m_exception = new WaveException(false, "");
			}

		/// <summary>
		/// Initializes a new instance of the <see cref="WaveProcessingStatus"/> struct.
		/// </summary>
		/// <param name="status">The status.</param>
		/// <param name="queueEmpty">if set to <c>true</c> [queue empty].</param>
		/// <param name="exception">The exception.</param>
		public WaveProcessingStatus(RuleProcessingStatus status, Boolean queueEmpty, WaveException exception)
			{
			m_status = status;
			m_queueEmpty = queueEmpty;
			m_exception = exception;
			}

		/// <summary>
		/// Gets the status.
		/// </summary>
		public RuleProcessingStatus Status
			{
			get { return m_status; }
			}

		/// <summary>
		/// Gets a value indicating whether the Queue is now empty.
		/// </summary>
		public Boolean QueueEmpty
			{
			get { return m_queueEmpty; }
			}

		/// <summary>
		/// Gets the exception that was thrown if any during the processing
		/// </summary>
		public WaveException Exception
			{
			get { return m_exception; }
			}
		}
	}
