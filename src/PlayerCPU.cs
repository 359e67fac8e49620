/*
 * Drives a Player on the owning client with a utility AI. Awake caches the Player on the same
 * object and runs SetupInput before any decision is made. FixedUpdate re-picks the highest-scoring
 * action from utilityActions after each randomly timed interval, then applies the current action
 * every step.
 */
using UnityEngine;
using Unity.Netcode;
using System.Collections.Generic;

/// <summary>
/// Used to simulate a controller, via Utility AI decisions, for a Player class. Requires a player object on the component.
/// </summary>
public abstract class PlayerCPU : NetworkBehaviour
{
    private float lastDecisionTime = 0;
    /// <summary>
    /// The first decision comes after this 0.5 s. Later intervals are drawn between decisionTickMin
    /// and decisionTickMax.
    /// </summary>
    private float decisionTick = 0.5f;
    private float decisionTickMin = 1f;
    private float decisionTickMax = 4f;
    protected List<UtilityAction> utilityActions = new List<UtilityAction>();
    protected UtilityAction currentAction;
    protected abstract class UtilityAction
    {
        float lastDecisionTime = 0;
        float decisionTick = 0;

        protected abstract float decisionTickMin { get; set; }
        protected abstract float decisionTickMax { get; set; }

        public abstract void TakeAction(Player controller);
        public abstract int CalculateDanger();

        /// <summary>
        /// Per-action throttle: returns true at most once per random interval, e.g. with a 1–3 s
        /// range it then waits 1–3 s.
        /// </summary>
        protected bool PerfomAction()
        {
            if (Time.time - lastDecisionTime > decisionTick)
            {
                decisionTick = Random.Range(decisionTickMin, decisionTickMax);
                lastDecisionTime = Time.time;
                return true;
            }
            return false;
        }
    }


    [SerializeField] protected Player player;


    public abstract void SetupInput();


    private void Awake()
    {
        player = GetComponent<Player>();
        SetupInput();
    }

    UtilityAction Decide()
    {

        // Reading index 0 requires a non-empty list. The strict comparison keeps the earliest
        // action on ties.
        UtilityAction utilityAction = utilityActions[0];
        foreach (var action in utilityActions)
        {
            if (action.CalculateDanger() > utilityAction.CalculateDanger())
            {
                utilityAction = action;
            }
        }

        return utilityAction;
    }

    protected void FixedUpdate()
    {
        if (!IsOwner) { return; }

        if (Time.time - lastDecisionTime > decisionTick)
        {
            currentAction = Decide();
            decisionTick = Random.Range(decisionTickMin, decisionTickMax);
            lastDecisionTime = Time.time;
        }
        // The action runs every fixed step, not only when a new decision is made.
        if (player != null && currentAction != null)
        {
            currentAction.TakeAction(player);
        }

    }


}
