#!/usr/bin/env bash
# Starts the local servers that the jobs and tests talk to (run as root): see README.md.
set -euo pipefail
