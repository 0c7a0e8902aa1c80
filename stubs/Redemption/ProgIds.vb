' Stand-in for Redemption under the names the suite registers it by: each ProgId family
' (SalesOutlookOMG, JalviLinOMG, QuanoBexOMG, SalesOutlookZENRILIA) is the same classes.
Imports System.Runtime.InteropServices

Namespace Redemption.ProgIds

    <ComVisible(True), ProgId("SalesOutlookOMG.RDOSession")> Public Class SalesOutlookOMG_RDOSession : Inherits Redemption.RDOSession : End Class
    <ComVisible(True), ProgId("SalesOutlookOMG.MAPITable")> Public Class SalesOutlookOMG_MAPITable : Inherits Redemption.MAPITable : End Class
    <ComVisible(True), ProgId("SalesOutlookOMG.MAPIUtils")> Public Class SalesOutlookOMG_MAPIUtils : Inherits Redemption.MAPIUtils : End Class
    <ComVisible(True), ProgId("SalesOutlookOMG.SafeMailItem")> Public Class SalesOutlookOMG_SafeMailItem : Inherits Redemption.SafeMailItem : End Class
    <ComVisible(True), ProgId("SalesOutlookOMG.SafePostItem")> Public Class SalesOutlookOMG_SafePostItem : Inherits Redemption.SafePostItem : End Class
    <ComVisible(True), ProgId("SalesOutlookOMG.SafeContactItem")> Public Class SalesOutlookOMG_SafeContactItem : Inherits Redemption.SafeContactItem : End Class
    <ComVisible(True), ProgId("SalesOutlookOMG.SafeTaskItem")> Public Class SalesOutlookOMG_SafeTaskItem : Inherits Redemption.SafeTaskItem : End Class
    <ComVisible(True), ProgId("SalesOutlookOMG.SafeAppointmentItem")> Public Class SalesOutlookOMG_SafeAppointmentItem : Inherits Redemption.SafeAppointmentItem : End Class
    <ComVisible(True), ProgId("SalesOutlookOMG.SafeCurrentUser")> Public Class SalesOutlookOMG_SafeCurrentUser : Inherits Redemption.SafeCurrentUser : End Class

    <ComVisible(True), ProgId("JalviLinOMG.RDOSession")> Public Class JalviLinOMG_RDOSession : Inherits Redemption.RDOSession : End Class
    <ComVisible(True), ProgId("JalviLinOMG.MAPITable")> Public Class JalviLinOMG_MAPITable : Inherits Redemption.MAPITable : End Class
    <ComVisible(True), ProgId("JalviLinOMG.MAPIUtils")> Public Class JalviLinOMG_MAPIUtils : Inherits Redemption.MAPIUtils : End Class
    <ComVisible(True), ProgId("JalviLinOMG.SafeMailItem")> Public Class JalviLinOMG_SafeMailItem : Inherits Redemption.SafeMailItem : End Class
    <ComVisible(True), ProgId("JalviLinOMG.SafePostItem")> Public Class JalviLinOMG_SafePostItem : Inherits Redemption.SafePostItem : End Class
    <ComVisible(True), ProgId("JalviLinOMG.SafeContactItem")> Public Class JalviLinOMG_SafeContactItem : Inherits Redemption.SafeContactItem : End Class
    <ComVisible(True), ProgId("JalviLinOMG.SafeTaskItem")> Public Class JalviLinOMG_SafeTaskItem : Inherits Redemption.SafeTaskItem : End Class
    <ComVisible(True), ProgId("JalviLinOMG.SafeAppointmentItem")> Public Class JalviLinOMG_SafeAppointmentItem : Inherits Redemption.SafeAppointmentItem : End Class
    <ComVisible(True), ProgId("JalviLinOMG.SafeCurrentUser")> Public Class JalviLinOMG_SafeCurrentUser : Inherits Redemption.SafeCurrentUser : End Class

    <ComVisible(True), ProgId("QuanoBexOMG.RDOSession")> Public Class QuanoBexOMG_RDOSession : Inherits Redemption.RDOSession : End Class
    <ComVisible(True), ProgId("QuanoBexOMG.MAPITable")> Public Class QuanoBexOMG_MAPITable : Inherits Redemption.MAPITable : End Class
    <ComVisible(True), ProgId("QuanoBexOMG.MAPIUtils")> Public Class QuanoBexOMG_MAPIUtils : Inherits Redemption.MAPIUtils : End Class
    <ComVisible(True), ProgId("QuanoBexOMG.SafeMailItem")> Public Class QuanoBexOMG_SafeMailItem : Inherits Redemption.SafeMailItem : End Class
    <ComVisible(True), ProgId("QuanoBexOMG.SafePostItem")> Public Class QuanoBexOMG_SafePostItem : Inherits Redemption.SafePostItem : End Class
    <ComVisible(True), ProgId("QuanoBexOMG.SafeContactItem")> Public Class QuanoBexOMG_SafeContactItem : Inherits Redemption.SafeContactItem : End Class
    <ComVisible(True), ProgId("QuanoBexOMG.SafeTaskItem")> Public Class QuanoBexOMG_SafeTaskItem : Inherits Redemption.SafeTaskItem : End Class
    <ComVisible(True), ProgId("QuanoBexOMG.SafeAppointmentItem")> Public Class QuanoBexOMG_SafeAppointmentItem : Inherits Redemption.SafeAppointmentItem : End Class
    <ComVisible(True), ProgId("QuanoBexOMG.SafeCurrentUser")> Public Class QuanoBexOMG_SafeCurrentUser : Inherits Redemption.SafeCurrentUser : End Class

    <ComVisible(True), ProgId("SalesOutlookZENRILIA.RDOSession")> Public Class SalesOutlookZENRILIA_RDOSession : Inherits Redemption.RDOSession : End Class
    <ComVisible(True), ProgId("SalesOutlookZENRILIA.MAPITable")> Public Class SalesOutlookZENRILIA_MAPITable : Inherits Redemption.MAPITable : End Class
    <ComVisible(True), ProgId("SalesOutlookZENRILIA.MAPIUtils")> Public Class SalesOutlookZENRILIA_MAPIUtils : Inherits Redemption.MAPIUtils : End Class
    <ComVisible(True), ProgId("SalesOutlookZENRILIA.SafeMailItem")> Public Class SalesOutlookZENRILIA_SafeMailItem : Inherits Redemption.SafeMailItem : End Class
    <ComVisible(True), ProgId("SalesOutlookZENRILIA.SafePostItem")> Public Class SalesOutlookZENRILIA_SafePostItem : Inherits Redemption.SafePostItem : End Class
    <ComVisible(True), ProgId("SalesOutlookZENRILIA.SafeContactItem")> Public Class SalesOutlookZENRILIA_SafeContactItem : Inherits Redemption.SafeContactItem : End Class
    <ComVisible(True), ProgId("SalesOutlookZENRILIA.SafeTaskItem")> Public Class SalesOutlookZENRILIA_SafeTaskItem : Inherits Redemption.SafeTaskItem : End Class
    <ComVisible(True), ProgId("SalesOutlookZENRILIA.SafeAppointmentItem")> Public Class SalesOutlookZENRILIA_SafeAppointmentItem : Inherits Redemption.SafeAppointmentItem : End Class
    <ComVisible(True), ProgId("SalesOutlookZENRILIA.SafeCurrentUser")> Public Class SalesOutlookZENRILIA_SafeCurrentUser : Inherits Redemption.SafeCurrentUser : End Class

End Namespace
